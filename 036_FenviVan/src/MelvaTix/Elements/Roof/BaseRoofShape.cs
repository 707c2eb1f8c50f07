/*
 * Keeps a roof as a tree of section children, one per outline edge, whose crease children describe
 * the faces, and turns that tree into a computed roof style, cladding layers and timber solids.
 * RebuildSurfaces fills Roof from the sections and computes its layers. ConstructSolidGeometryEx
 * then recreates rafters, purlins, cladding, windows, panels and chimney holes, and lets the
 * statical structure cut the timbers. Dialog edits go into a full clone held in
 * ShapeProps.TheRoofBuffer, whose sections RebuildTree later swaps in. Transforms rewrite the
 * section reference edges and rebuild, and static helpers pick surfaces along a view ray and
 * convert plain BaseRoof objects after a document has loaded.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Runtime.Serialization;
using System.Windows.Forms;
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Roof.Cladding;
using FenviVan.MelvaTix.Resources;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using static Torvolio.CyCore.Document;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyRoof;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Application = Torvolio.CyCore.Application;

namespace FenviVan.MelvaTix.Elements.Roof
{
    [Serializable]
    public partial class BaseRoofShape : BaseRoof, IAECTreeElement, IReshapeable
    {
        #region attributes
        /// <summary>
        /// Chimneys that holes are cut for. CollectChimneys fills it from every foil of every story
        /// of the current building, keeping one chimney per XY position. AddChimneyHoles and
        /// GetAssignedChimneys read it. It stays null until the first collection.
        /// </summary>
        internal BaseObjectCollList roofChimneys;
        /// <summary>
        /// InitRoofLayers sets this back to null at the start of every RebuildSurfaces, so it never
        /// survives a surface rebuild.
        /// </summary>
        internal CyRoofStyle roofHelpLayer;
        /// <summary>
        /// Lower companion of roofDoubleLayer, built by ComputeDoubleRoofLayers from the
        /// double-roof and verge creases with zero projection. It is null whenever no crease has a
        /// double roof.
        /// </summary>
        protected CyRoofStyle roofDoubleLayerBottom;
        /// <summary>
        /// Exists only during one ConstructSolidGeometryEx call made with showProgress set:
        /// PrepareConstructSolidGeometry creates it, and the finally block of
        /// ConstructSolidGeometryEx closes it and sets it to null.
        /// </summary>
        protected CyProgressDialog progressDialog;
        /// <summary>
        /// Outline contours of the parent story, fetched again by each
        /// PrepareConstructSolidGeometry and exposed through TempOutLineConturs. The value is null
        /// when the roof has no parent story.
        /// </summary>
        protected Poly2List tempOutLineConturs;

        #endregion

        #region static fields

        /// <summary>
        /// Queue of roofs of exactly type BaseRoof found while a document loads. The first entry
        /// also registers DocManager_DocumentLoaded, which converts the whole queue and then sets
        /// it back to null.
        /// </summary>
        private static List<BaseRoof> convertRoofList;

        #endregion

        #region constructors and disposer
	
        /// <summary>
        /// Same as the full constructor with createShapeStructure set, so one section per outline
        /// edge is built right away.
        /// </summary>
        public BaseRoofShape(Document doc, BStory story, Poly3 inputPolygon, RoofShapeProperties props) :
            this(doc, story, inputPolygon, props, true)
        {
        }
	
        /// <summary>
        /// inputPolygon is changed in place: it is marked closed and a repeated closing point is
        /// removed from the caller's object.
        /// </summary>
        public BaseRoofShape(Document doc, BStory story, Poly3 inputPolygon, RoofShapeProperties props, 
            bool createShapeStructure)
            : base(doc, story, null, null)
        {
            // An outline without edges leaves the roof with only what the base constructor sets
            // up: no shape properties, no materials and no sections.
            if (inputPolygon.EdgeCount == 0)
            {
                return;
            }
            // Drawn one priority step above walls, so the roof is painted over them.
            this.drawingPriority = AECManager.wallDrawingPriority + 1;
            double level = story.CurrentFoil.WorkingPlane.PlanePoint.z; 
            double zLevel = story.Foil.WorkingPlane.PlanePoint.z;

            // always counter clock wise
            inputPolygon.Closed = true;
            // When the last point repeats the first, the closed polygon would end in a zero-length
            // edge, so that duplicate point is dropped.
            if (inputPolygon.Points[0].Equals(inputPolygon.Points[inputPolygon.Points.Count - 1]))
            {
                inputPolygon.Points.RemoveAt(inputPolygon.Points.Count - 1);
            }
            // get z position of the story and the outline polygon
            double inputHeight = inputPolygon.Points[0].z;

            // Projecting onto XY discards the outline's heights; the sections are created from the
            // flat 2D shape.
            Poly2 purePoly2 = inputPolygon.Flatten(Util.AxisType.XY);
            // A clockwise outline is reversed, so the sections are always created in
            // counterclockwise order around the outline, the same winding that Mirror restores
            // after reflecting.
            if (purePoly2.Winding == Util.WindingRule.Clock)
            {
                purePoly2.Points.Reverse();
            }
            // The roof stores a clone of the given properties rather than the caller's object.
            RoofShapeProperties shapeProps = props.Clone() as RoofShapeProperties;
            // Added before CreateShapeStructure runs, because RoofProps, which
            // CreateShapeStructure reads, searches objectProps for the properties.
            this.objectProps.Add(shapeProps);

            CloneAndUpdateVisuMaterials();
            InitMaterials();

            // Passing false lets a caller create the sections itself after construction.
            if (createShapeStructure)
            {
                CreateShapeStructure(new Poly3(purePoly2));
            }
        }

        /// <summary>
        /// Creates no sections and stores props as given, without cloning.
        /// ConvertIntoShapeStructure uses this form with an already cloned set and then adds the
        /// sections one by one.
        /// </summary>
        public BaseRoofShape(Document doc, BStory story, RoofShapeProperties props)
            : base(doc, story, null, null)
        {
            this.drawingPriority = AECManager.wallDrawingPriority + 1;

            this.objectProps.Add(props);
            this.ParentStory = story;
            CloneAndUpdateVisuMaterials();
        }

        /// <summary>
        /// copy constructor
        /// </summary>
        /// <param name="source"></param>
        public BaseRoofShape(BaseRoofShape source)
            : base(source)
        {
        }
	
        public BaseRoofShape(RoofShapeProperties properties, BaseRoofShape source) : 
            base(properties, true)
        {       
        }

        /// <param name="properties"></param>
        /// <param name="createVisuMats"></param>
        public BaseRoofShape(RoofShapeProperties properties, bool createVisuMats)
            : base(properties, createVisuMats)
        {
        }


        /// <summary>
        /// constructor for serialization
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected BaseRoofShape(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        #endregion

        #region Roof elements

        /// <summary>
        ///  return roof surfaces included cladding
        /// </summary>
        /// <returns>array with world coordinates</returns>
        public override Poly3List GetSurfaces(RoofStyleBaseProperties.RoofSurfaceFlags surfaceFlags)
        {
            // With NoDormer, the search gets BaseDormer as its third argument, the stop type that
            // keeps dormer subtrees out of the result. Without it, every roof surface below this
            // roof is returned.
            try
            {
                BaseObjectCollList list;
                if (FlagSet.AnyFlagsSet(surfaceFlags, RoofStyleBaseProperties.RoofSurfaceFlags.NoDormer))
                {
                    list = FindChildren(typeof(BaseRoofSurface), true, typeof(BaseDormer));
                }
                else
                {
                    list = FindChildren(typeof(BaseRoofSurface), true);
                }
                Poly3List surfaces = new Poly3List();
                // hMatrix stays null unless GlobalCoordinates is requested. It then lifts each
                // polygon by the roof level: with GetLevelZ() at 3.0, a surface point at z 2.5
                // comes back at 5.5.
                Matrix34 hMatrix = null;
                if (FlagSet.AnyFlagsSet(surfaceFlags, RoofStyleBaseProperties.RoofSurfaceFlags.GlobalCoordinates))
                {
                    hMatrix = Matrix34.Translation(0.0, 0.0, GetLevelZ());
                }

                foreach (IBaseObject item in list)
                {
                    BaseRoofSurface surface = (BaseRoofSurface)item;
                    if (surface.RoofSurface != null)
                    {
                        // if requested create a clone of the polygon with level translation
                        if (hMatrix == null)
                        {
                            // Without the global flag, the list holds the roof's own surface
                            // polygon objects, so a caller that changes them changes the roof
                            // surfaces.
                            surfaces.Add(surface.RoofSurface); // don't clone the polygon!!
                        }
                        else
                        {
                            surfaces.Add(AECRoofSurface.SurfacePolyCloneFrom(surface.RoofSurface, hMatrix));
                        }
                    }
                }
                return surfaces;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        /// <param name="pos"></param>
        /// <returns></returns>
        public override RoofCrease GetRoofCreaseAtPos(Vector3 pos)
        {
            // Returns the first non-dormer crease whose IsPosInside yields a surface. Nested
            // creases are searched too.
            try
            {
                BaseObjectCollList creaseList = FindChildren(typeof(BaseRoofCrease), true, typeof(BaseDormer));
                double levelZ = GetLevelZ();
                foreach (IBaseObject iCrease in creaseList)
                {
                    BaseRoofCrease crease = (BaseRoofCrease)iCrease;
                    BaseRoofSurface surface = crease.IsPosInside(pos);
                    if (surface != null)
                    {
                        Plane plane = ((Poly3)surface.RoofSurface).GetPolygonPlane();
                        // pos.z becomes the plane height at (x, y) plus the roof level, for
                        // example 2.0 + 3.0 = 5.0. A vertical plane, whose normal has a near-zero
                        // z, keeps the incoming z and only adds the level.
                        if (!Util.NearZero(plane.Normal.z)) // get z- coordinate
                        {
                            pos.z = plane.GetZHeightAt(pos.x, pos.y);
                        }
                        pos.z += levelZ;
                        return crease.CreaseProperties.Data;
                    }
                }
                // Also the result when no crease contains the position, or when the roof has no
                // creases.
                return null;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }
        #endregion

        #region IAECTreeElement
        /// <param name="maybeGroup">if false this is a part of a roof group (shape line)</param>
        /// <param name="theElement">the element from which the upward call is made</param>
        /// <param name="reason">the reason why we need the root</param>
        /// <returns></returns>
        public static bool InitDelegatesWithRoofAsRoot(bool maybeGroup, AECElement theElement, TreeMutationReason reason)
        {
            // me is the roof shape that FindParent finds from theElement. Without one, the caller
            // keeps its own delegates.
            AECElement me = theElement.FindParent(typeof(BaseRoofShape)) as AECElement;

            if (me == null)
            {
                return false;
            }

            // Inside a merge group, rebuilding goes to the group while updates, update data and
            // transform handling stay with the roof shape. The undo entry is always recorded for
            // the element that asked.
            if (maybeGroup)
            {
                BaseRoofMergeGroup group = me.FindParent(typeof(BaseRoofMergeGroup)) as BaseRoofMergeGroup;
                if (group != null)
                {
                    // With NOMUTATION no delegate is set and false is returned, so the caller
                    // falls back to the default delegates. This holds in both branches.
                    if (reason == TreeMutationReason.NOMUTATION)
                    {
                        return false;
                    }
                    theElement.Tree.SetUndoEntryDelegate = theElement;
                    theElement.Tree.SetUpdateDelegates = me;
                    theElement.Tree.SetRebuildDelegates = group;
                    theElement.Tree.SetGetUpdateDataDelegate = me;
                    theElement.Tree.SetTransformedTreeDelegate = me;
                    return true;
                }
            }

            // default to the shape as root

            if (reason == TreeMutationReason.NOMUTATION)
            {
                return false;
            }

            theElement.Tree.SetUndoEntryDelegate = theElement;
            theElement.Tree.SetUpdateDelegates = me;
            theElement.Tree.SetRebuildDelegates = me;
            theElement.Tree.SetGetUpdateDataDelegate = me;
            theElement.Tree.SetTransformedTreeDelegate = me;
            return true;

        }

        /// <param name="reason"></param>
        public override void InitDelegates(TreeMutationReason reason)
        {
            // Falls back to the base delegates when no roof shape root applies, or when the reason
            // is NOMUTATION.
            if (!InitDelegatesWithRoofAsRoot(true, this, reason))
            {
                base.InitDelegates(reason);
            }
        }

        /// <param name="reason"></param>
        /// <returns></returns>
        public override object GetUpdateData(TreeMutationReason reason)
        {
            // Every element of the tree hands the whole roof to the update. RebuildTree then reads
            // the roof's ShapeProps.TheRoofBuffer from this data.
            return this; // everybody gets the roof for updating!!!
        }

        /// <param name="a"></param>
        /// <returns></returns>
        internal static bool MustRecreateNodeElement(AECElement a)
        {
            // windows must not be rebuilt
            if (a is BaseRoofWindow)
            {
                return (false);
            }
            // constructions must not be rebuilt
            if (a is BaseBeamArea)
            {
                return (false);
            }
            if (a is BeamAngleValley)
            {
                return (false);
            }
            if (a is BeamValleyBoard)
            {
                return (false);
            }
            return (true);

        }


        /// <summary>
        /// The material list is cleared first, so only the current ShapeProps materials are in it
        /// after the refill. CreateAndInsertRoof calls this on the dialog's buffer roof before
        /// inserting it.
        /// </summary>
        public void UpdateVisuMaterials()
        {
            visualizationMaterials.Clear();
            ShapeProps.Materials.CloneOrInstantiateVisuMaterials();
            ShapeProps.Materials.UpdateVisuMaterials(visualizationMaterials);
        }

        /// <summary>
        /// Called from the base object
        /// </summary>
        /// <param name="sender">the original sender that sent the notification</param>
        /// <param name="data">asociated  data (RoofShape,or null if nothing is asociated)</param>
        public virtual void RebuildTree(AECElement sender, object data)
        {
            // A beam area passed as data rebuilds its own tree first, before the roof itself is
            // rebuilt.
            BaseBeamArea beamArea = data as BaseBeamArea;
            if (beamArea != null)
            {
                beamArea.RebuildTree(null, null);
            }

            CyProgressDialog pd = null;
            // DisableClipping returns whether clipping was on. Clipping is switched back on in the
            // finally block only in that case, so an outer caller that had it off keeps it off.
            bool clippingState = AECManager.DisableClipping();
            // The shared dormer surface buffer is dropped, so nothing computed for the old roof
            // shape is reused.
            DormerToolBase.ClearRoofSurfaceBuffer();
            try
            {
                bool doMute = MustRecreateNodeElement(sender);

                BaseObjectCollList creaseList = FindChildren(typeof(BaseRoofCrease), true);
                pd = new CyProgressDialog();
                pd.Text = ResourceHelper.GetString("strRoofStructureProgressTitle");
                pd.OverallText = ResourceHelper.GetString("strRoofStructureProgressInitializing");
                pd.ShowBothBars = false;
                // The dialog is created in every case but shown only for mutating changes on roofs
                // with more than 10 creases, or when the carpentry plugin test passes. The finally
                // block closes it either way.
                if ((doMute && creaseList.Count > 10) || RoofUtils.TestExistCarpentryPlugin(this))
                {
                    pd.Show(Application.MDIWindow);
                }

                int progressMax = 8;
                pd.OverallMaximum = progressMax;
                BaseRoofShape roofBuffer = null;
                // When data is a roof whose properties carry a dialog buffer, that buffer's
                // sections replace this roof's and the buffer is cleared, so it is applied only
                // once. Otherwise purlins are recomputed only for changes that
                // MustRecreateNodeElement accepts.
                BaseRoofShape newData = data as BaseRoofShape;
                if (newData != null && newData.ShapeProps != null)
                {
                    roofBuffer = newData.ShapeProps.TheRoofBuffer;
                }
                if (roofBuffer != null)
                {
                    pd.OverallText = ResourceHelper.GetString("strProgressComputeRoofstyle");
                    pd.OverallValue++;
                    ReplaceRoof(roofBuffer, doMute);
                    newData.ShapeProps.TheRoofBuffer = null;
                    pd.OverallValue++;
                }
                else
                {
                    pd.OverallText = ResourceHelper.GetString("strProgressComputeRoofstyle");
                    pd.OverallValue++;
                    if (doMute)
                    {
                        ComputePurlins();
                    }
                    pd.OverallValue++;
                }

                // The answer is passed as calcTimberDetails. When it is false,
                // PrepareConstructSolidGeometry restricts the NC generation levels for this build.
                bool restrict = RoofUtils.AskTimberDetailsRestrict(this);

                pd.OverallText = ResourceHelper.GetString("strProgressRoofInsertComponents");
                pd.OverallValue++;

                ConstructSolidGeometryEx(true, restrict, false);
                pd.OverallValue++;

                pd.OverallText = ResourceHelper.GetString("strProgressRoofUpdateDormerWalls");
                pd.OverallValue++;
                // Dormer walls are updated after the roof solids are rebuilt.
                UpdateDormerWalls();
                pd.OverallValue++;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                if (pd != null)
                {
                    pd.Close();
                    pd = null;
                }
                if (clippingState)
                {
                    AECManager.EnableClipping();
                }
            }
        }   

        public override void TransformedTree()
        {
            base.TransformedTree();
            // Asks the tree which element rebuilds on a user action. When that element has an
            // ancestor other than this roof, the whole tree is taken out of the document, rebuilt
            // and put back.
            AECElement root = Tree.GetRebuildElement(TreeMutationReason.USERACTION) as AECElement;
            if (root != null)
            {
                root = FindParent(root) as AECElement;
                if (root != null && !root.Equals(this))
                {
                    // The foil is read before removal so the tree is inserted again on the same
                    // foil.
                    BFoil foil = Foil;
                    Tree.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                    Tree.RebuildTree(null);
                    Tree.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil);
                }
            }
        }

        #endregion IAECTreeElement

        #region ICyRerouteInterface interface
        /// <param name="e"></param>
        public static void ReroutePropertiesDialog(ReroutePropertiesDialogEventArgs e)
        {
            // Takes the roof shape above the first selected object that is a sheet element, a
            // cladding area, a purlin coupling area or a surface of exactly type BaseRoofSurface.
            // Other selected types are skipped.
            BaseRoofShape roof = null;

            try
            {
                foreach (IBaseObject iObj in e.SelectedObjects)
                {
                    BaseObject obj = (BaseObject)iObj;
                    AECElement ele = null;
                    if (obj is SheetBaseElement || obj is SheetCladdingAreaElement || obj is BeamCouplingPurlinArea || 
                        obj.GetType() == typeof(BaseRoofSurface))
                    {
                        ele = obj as AECElement;
                    }
                    if (ele != null)
                    {
                        roof = ele.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                    }
                    if (roof != null)
                    {
                        break;
                    }
                }
                if (roof != null)
                {
                    RoofShapeProperties roofProperties = roof.ShapeProps;
                    {
                        // Opens the roof's own properties dialog. Only an OK result reports the
                        // roof as changed.
                        e.DialogResult = roof.ShowDialog(Application.MDIWindow);
                        if (e.DialogResult == DialogResult.OK)
                        {
                            e.ChangedObjects.Add(roof);
                        }
                    }
                }
            }
            catch
            {
                e.ChangedObjects.Clear();
                e.DialogResult = DialogResult.Cancel;
            }
            finally
            {
                // called reports whether a roof was found, even when the dialog was cancelled or
                // failed.
                e.called = roof != null;
            }
        }

        #endregion

        #region purlins

        /// <summary>
        /// True only when no crease outside dormer shapes has a FixWidth above 0.0001. A roof
        /// without creases also reads as true.
        /// </summary>
        public bool SectionWidthAutomatic
        {
            get
            {
                try
                {
                    foreach (IBaseObject iCrease in FindChildren(typeof(BaseRoofCrease), true, typeof(BaseDormerShape)))
                    {
                        BaseRoofCrease crease = (BaseRoofCrease)iCrease;
                        if (crease.CreaseProperties.Data.FixWidth > 0.0001)
                        {
                            return false;
                        }
                    }
                    return true;
                }
                catch (Exception eve)
                {
                    Logging.Log(this, eve);
                    return false;
                }
            }

            // True writes 0 to every such crease's FixWidth. False copies SectionWidth into
            // FixWidth, for example 0.12 becomes 0.12, so the getter then reads false. A
            // SectionWidth of 0 still reads as automatic afterwards.
            set
            {
                try
                {
                    foreach (IBaseObject iCrease in FindChildren(typeof(BaseRoofCrease), true, typeof(BaseDormerShape)))
                    {
                        BaseRoofCrease crease = (BaseRoofCrease)iCrease;
                        if (value)
                        {
                            crease.CreaseProperties.Data.FixWidth = 0.0; // set to zero for optimization
                        }
                        else
                        {
                            // we need a value here
                            crease.CreaseProperties.Data.FixWidth = crease.CreaseProperties.Data.SectionWidth;
                        }
                    }
                }
                catch (Exception eve)
                {
                    Logging.Log(this, eve);
                }
            }
        }

        /// <returns></returns>
        bool ComputePurlins()
        {
            // With both snow guards and tile separations present, the rebuild runs twice. The
            // first pass computes the roof without cladding layers, each tile separation then
            // takes its layer distances from the first surface of its crease, and a full pass
            // follows. Otherwise a single full rebuild is done.
            try
            {
                bool ok = false;
                BaseObjectCollList snowGuardList = FindChildren(typeof(BaseRoofDragg), true);
                BaseObjectCollList tileSeperateList = FindChildren(typeof(BaseRoofTileSeperate), true);
                if (snowGuardList.Count > 0 && tileSeperateList.Count > 0)
                {
                    // If the first pass fails, the second is skipped and false is returned.
                    if (RebuildSurfaces(false))
                    {
                        foreach (IBaseObject iTileSeperate in tileSeperateList)
                        {
                            BaseRoofTileSeperate tileSeperate = (BaseRoofTileSeperate)iTileSeperate;
                            BaseRoofCrease crease = tileSeperate.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
                            if (crease != null)
                            {
                                crease.UpdateBaseObject();
                                BaseObjectCollList list = crease.FindChildren(typeof(BaseRoofSurface), false);
                                if (list.Count > 0)
                                {
                                    BaseRoofSurface surface = list[0] as BaseRoofSurface;
                                    tileSeperate.TileProperties.InitLayerDistances(surface);
                                }
                            }
                        }
                        ok = RebuildSurfaces(true);  // add snow guards as purlins (after tiles!!!)
                    }
                }
                else
                {
                    ok = RebuildSurfaces(true);
                }
                return ok;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        /// <summary>
        /// Reattaches every roof window among the openings to this roof and notifies it.
        /// ReplaceRoof calls this after swapping sections, so windows follow the new crease data.
        /// </summary>
        void UpdateRoofOpenings()
        {
            try
            {
                foreach (BaseOpening opening in Openings)
                {
                    BaseRoofWindow window = opening as BaseRoofWindow;
                    if (window != null)
                    {
                        window.Parent = this;
                        window.OnParentChanged();
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Same reattachment for panels among the direct children.
        /// </summary>
        void UpdateRoofPanels()
        {
            try
            {
                foreach (IAECElement child in Children)
                {
                    BaseRoofPanel panel = child as BaseRoofPanel;
                    if (panel != null)
                    {
                        panel.Parent = this;
                        panel.OnParentChanged();
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }


        /// <param name="src"></param>
        /// <param name="compute"></param>
        public bool ReplaceRoof(BaseRoofShape src, bool compute)
        {
            // Replaces this roof's direct sections with deep clones of src's sections.
            // CopyRoofCollectionRecursive then relinks section, crease and dormer data of the
            // clones by index against src, and CopyRoofPositions copies the dormer wall
            // references.
            try
            {
                // A null src, or src being this roof itself, changes no sections. Only the
                // optional purlin computation runs.
                if (src != null && !this.Equals(src))
                {
                    foreach (IBaseObject iSection in FindChildren(typeof(BaseRoofSection), false))
                    {
                        BaseRoofSection section = (BaseRoofSection)iSection;
                        // The old sections are all removed before the clones are added, so the two
                        // sets never coexist as children.
                        RemoveChildElement(section, false);
                    }
                    foreach (IBaseObject iSection in src.FindChildren(typeof(BaseRoofSection), false))
                    {
                        BaseRoofSection src2 = (BaseRoofSection)iSection;
                        BaseRoofSection section = src2.CloneWithChildren(null, true, null, true) as BaseRoofSection;
                        AddChildElement(section, false);
                    }
                    CopyRoofCollectionRecursive(this, src);
                    src.CopyRoofPositions(this);
                    if (compute)
                    {
                        // Only with compute are purlins rebuilt and windows and panels reattached.
                        // Without it, the swapped sections keep stale surfaces until a later
                        // rebuild.
                        bool ok = ComputePurlins();

                        UpdateRoofOpenings();
                        UpdateRoofPanels();
                        return ok;
                    }
                    else
                    {
                        return true;
                    }
                }
                else
                {
                    if (compute)
                    {
                        return ComputePurlins();
                    }
                    else
                    {
                        return true;
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        /// <param name="newRoof"></param>
        public bool Replace(BaseRoofShape newRoof)
        {
            try
            {
                // The throw lands in the catch below, so a null roof is logged and reported as
                // false.
                if (newRoof == null)
                {
                    throw new BaseArgumentNullException();
                }

                // Solids are rebuilt with the statical structure and no progress dialog. The
                // result is true once this runs, whatever ReplaceRoof returned.
                ReplaceRoof(newRoof, true);
                ConstructSolidGeometryEx(true, false);
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        /// <returns></returns>
        bool UpdateDormerWalls()
        {
            // Clipping is switched off for all wall updates and restored in the finally block only
            // if it was on.
            bool clippingState = AECManager.DisableClipping();
            try
            {
                BaseObjectCollList wallList = FindChildren(typeof(BaseWall), true);
                if (wallList.Count > 0)
                {
                    foreach (IBaseObject iWall in wallList)
                    {
                        BaseWall wall = (BaseWall)iWall;
                        // Each wall is updated in its own try, so one failing wall does not stop
                        // the rest.
                        try
                        {
                            AECManager.UpdateOneWall(wall, false);
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                    }
                }
                // Reports whether dormer walls exist, not whether their updates succeeded.
                return wallList.Count > 0;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
            finally
            {
                if (clippingState)
                {
                    AECManager.EnableClipping();
                }
            }
        }
        
        /// <param name="computeRoofsurfaces"></param>
        /// <param name="foil"></param>
        /// <returns></returns>
        public bool ReplaceRoofInDocument(bool computeRoofsurfaces, BFoil foil = null)
        {
            DormerToolBase.ClearRoofSurfaceBuffer();

            CyProgressDialog pd = null;
            bool clippingState = AECManager.DisableClipping();
            try
            {
            // A roof inside a merge group hands the whole replacement to the group. The finally
            // block still runs and restores clipping.
            if (this.Parent is BaseRoofMergeGroup)
            {
                BaseRoofMergeGroup.DocumentReplaceParameter param = new BaseRoofMergeGroup.DocumentReplaceParameter();
                param.oldRoof = null;
                param.computeSurfaces = computeRoofsurfaces;
                return ((BaseRoofMergeGroup)this.Parent).ReplaceRoofInDocument(param);
            }      

                // Without an explicit foil, the roof goes back to the foil stored under its
                // FoilGuid.
                BFoil destFoil = foil;
                if (foil == null)
                {
                    destFoil = this.Document.FindBaseObjectByGuid(FoilGuid) as BFoil;
                }

                pd = new CyProgressDialog();
                pd.Text = ResourceHelper.GetString("strRoofStructureProgressTitle");
                pd.OverallText = ResourceHelper.GetString("strRoofStructureProgressInitializing");
                pd.ShowBothBars = false;
                pd.Show(Application.MDIWindow);
                // Nine fixed steps plus the two of the compute block, matching the increments
                // below: 11 steps when surfaces are computed, 9 otherwise.
                int progressMax = 9;
                if (computeRoofsurfaces)
                {
                    progressMax += 2;
                }
                pd.OverallMaximum = progressMax;

                // The returned flag decides whether all views are enabled again near the end.
                bool allViewMansDisabled = BatiUtils.GetDisableAllViewMans(this.Document);
                pd.OverallValue++;


                // The whole tree leaves the document before it is rebuilt and is inserted again on
                // destFoil afterwards.
                RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                pd.OverallValue++;

                if (computeRoofsurfaces)
                {
                    pd.OverallText = ResourceHelper.GetString("strProgressComputeRoofstyle");
                    pd.OverallValue++;
                    ComputePurlins();
                    pd.OverallValue++;
                }

                pd.OverallText = ResourceHelper.GetString("strRoofMergeProgressConstructSolidGeometry");
                pd.OverallValue++;
                ConstructSolidGeometryEx(true, false);
                pd.OverallValue++;
                pd.OverallText = ResourceHelper.GetString("strProgressRoofInsertComponents");
                pd.OverallValue++;
                InsertTreeToDocument(TreeArgs.defaultTreeArgs, destFoil, true);
                pd.OverallValue++;
                pd.OverallText = ResourceHelper.GetString("strProgressRoofUpdateDormerWalls");
                pd.OverallValue++;
                UpdateDormerWalls();
                pd.OverallValue++;
                if (allViewMansDisabled)
                {
                    this.Document.EnableAllViewMans(true);
                }
                pd.OverallValue++;

                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
            finally
            {
                if (pd != null)
                {
                    pd.Close();
                    pd = null;
                }

                if (clippingState)
                {
                    AECManager.EnableClipping();
                }
            }
        }
        #endregion

        #region sections
        /// <summary>
        /// find a roof section by GUID
        /// </summary>
        /// <param name="sectionReference"></param>
        /// <param name="searchInExtensionsTo"></param>
        /// <returns></returns>
        public BaseRoofSection FindRoofSection(Guid sectionReference, bool searchInExtensionsTo)
        {
            // searchInExtensionsTo is passed as the recursive flag of FindChildren, so true also
            // finds sections nested below direct children.
            foreach (IBaseObject iSection in this.FindChildren(typeof(BaseRoofSection), searchInExtensionsTo))
            {
                BaseRoofSection section = (BaseRoofSection)iSection;
                if (section.ObjectGuid == sectionReference)
                {
                    return section;
                }
            }
            return null;
        }


        /// <summary>
        /// find a roof section by GUID
        /// </summary>
        /// <param name="sectionReference"></param>
        /// <returns></returns>
        public BaseRoofSection FindRoofSection(Guid sectionReference)
        {
            // Searches direct section children only. With Guid.Empty it finds a section only if
            // one has an empty GUID, which ChangeRoofShapeStructure relies on for absent data.
            foreach (IBaseObject iSection in this.FindChildren(typeof(BaseRoofSection), false))
            {
                BaseRoofSection section = (BaseRoofSection)iSection;
                if (section.ObjectGuid == sectionReference)
                {
                    return section;
                }
            }
            return null;
        }

        /// <param name="creaseReference"></param>
        /// <returns></returns>
        public BaseRoofCrease FindRoofCrease(Guid creaseReference)
        {
            // Looks up by GUID among all creases, nested ones included, through the list's GUID
            // indexer.
            return FindChildren(typeof(BaseRoofCrease), true)[creaseReference] as BaseRoofCrease;
        }

        /// <param name="sec"></param>
        /// <returns></returns>
        public int FindRoofSectionIndex(BaseRoofSection sec)
        {
            // Position among the direct sections, the order in which the outline edges were added.
            return FindChildren(typeof(BaseRoofSection), false).IndexOf(sec);
        }

        public override bool ChangeRoofSection(RoofSection section, RoofSection newData)
        {
            try
            {
                // Only Section data can be applied. When its reference matches no section, the
                // null result throws, and the catch turns that into false.
                Section origSection = section as Section; 
                if (origSection != null)
                {                    
                    return FindRoofSection(origSection.BaseObjectReference).ChangeSectionShapeStructure(
                        newData as Section);
                }
                else
                {
                    return false;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        public override CyRoofStyle CreateLayer(RoofSolidHelpElement helpEle)
        {
            // A merge group gets the first chance to build the layer. The roof's own base version
            // runs when there is no group or the group returns null.
            BaseRoofMergeGroup mergeGroup = this.Parent as BaseRoofMergeGroup;
            if (mergeGroup != null)
            {
                CyRoofStyle layer = mergeGroup.CreateLayer(this, helpEle);
                if (layer != null)
                {
                    return layer;
                }
            }
            return base.CreateLayer(helpEle);
        }

        /// <summary>
        /// Same lookup and apply as ChangeRoofSection, but takes the Section directly.
        /// CopySectionPropertiesToTheRoofShapeStructure uses it for every section of the dialog
        /// properties.
        /// </summary>
        internal bool ChangeRoofSectionDeprecated(Section sectionData)
        {
            try
            {
                return FindRoofSection(sectionData.BaseObjectReference).ChangeSectionShapeStructure(sectionData);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        public bool ChangeRoofShapeStructure(Section sectionData1, Section sectionData2)
        {
            try
            {
                // Absent data keeps Guid.Empty, which normally matches no section, so that side
                // reports false.
                Guid sectionGuid1 = Guid.Empty;
                Guid sectionGuid2 = Guid.Empty;
                if (sectionData1 != null)
                {
                    sectionGuid1 = sectionData1.BaseObjectReference;
                }
                if (sectionData2 != null)
                {
                    sectionGuid2 = sectionData2.BaseObjectReference;
                }
                BaseRoofSection section1 = FindRoofSection(sectionGuid1);
                bool ok1 = false;
                if (section1 != null)
                {
                    ok1 = section1.ChangeSectionShapeStructure(sectionData1);
                }
                BaseRoofSection section2 = FindRoofSection(sectionGuid2);
                bool ok2 = false;
                if (section2 != null)
                {
                    ok2 = section2.ChangeSectionShapeStructure(sectionData2);
                }
                // Succeeds if at least one of the two sections changed.
                if (!ok1 && !ok2)
                {
                    return false;
                }
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }
        #endregion sections

        #region Roof shape structure
        protected void CreateShapeStructure(Poly3 ply)
        {
            try
            {
                // Without shape properties no sections are created, and nothing reports it.
                RoofShapeProperties props = this.RoofProps as RoofShapeProperties;
                if (props == null)
                {
                    return;
                }

                Section defaultSection = props.DefaultSection;
                // The default section's creases are computed once before being copied into every
                // new section.
                defaultSection.CalcCreases();
                Crease defaultsCrease = props.DefaultCrease as Crease;

                // One section per edge longer than 0.0001: a square outline gives four sections,
                // and a zero-length edge from a doubled point gives none.
                for (int e = 0; e < ply.EdgeCount; e++)
                {
                    Line3 edge = ply.GetEdge(e);
                    if (edge.Length > 0.0001)
                    {
                        RoofSectionProperties propsSection = new RoofSectionProperties(typeof(BaseRoofSection), edge,
                            0, defaultSection);
                        BaseRoofSection roofSection = new BaseRoofSection(Document, propsSection);
                        AddChildElement(roofSection, false);
                        // Each section starts with a single crease built on its own data, filled
                        // from the default crease, with its references rebuilt before it is
                        // attached.
                        Crease crease = new Crease(propsSection.Data);
                        crease.CopyValuesFrom(defaultsCrease);
                        crease.OnReconstructReferences();
                        roofSection.AddNewCrease(crease);
                    }
                }

                // Runs after all sections exist, so every section is read and justified.
                props.JustifyRoofSections();
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }


        #endregion

        #region select

        /// <param name="surfaceList"></param>
        /// <param name="viewRay"></param>
        /// <param name="outInterPt"></param>
        /// <returns></returns>
        public static AECRoofSurface PickRoofSurface(List<AECRoofSurface> surfaceList,
            Ray viewRay, ref Vector3 outInterPt)
        {
            try
            {
                // The view ray is intersected with each surface's plane through its first point. A
                // lambda of 1e100 or more means no intersection and is skipped.
                RayXYZ interRay = new RayXYZ(false, viewRay.origin, viewRay.direction);

                DoubleCollection interList = new DoubleCollection();
                List<AECRoofSurface> tempSurfaceList = new List<AECRoofSurface>();

                foreach (AECRoofSurface roofSurface in surfaceList)
                {

                    CyRoofSurface surface = roofSurface.RoofSurface;

                    if (surface != null)
                    {
                        PlanePN plane = new PlanePN(surface.Points[0],
                            surface.GetPolygonPlane().Normal);

                        double lambda = interRay.GetLambdaInterSection(plane);
                        if (lambda < 1.0E+100)
                        {
                            Vector3 interPoint = interRay.Org + interRay.Dir * lambda;
                            Poly2 polyFirst = new Poly2();
                            foreach (Vector3 vecValue in surface.Points)
                            {
                                polyFirst.Points.Add(new Vector2(vecValue.x, vecValue.y));
                            }
                            // The hit point and the surface are both projected to XY for the
                            // inside test, so only the plan outline decides whether the ray meets
                            // the surface.
                            if (polyFirst.IsPointInside(new Vector2(interPoint.x, interPoint.y), true, false))
                            {
                                interList.Add(lambda);
                                tempSurfaceList.Add(roofSurface);
                            }
                        }
                    }

                }
                // A single hit is returned directly. With several hits, the smallest lambda wins:
                // hits at 12.5 and 8.0 pick the second. On ties the earlier surface stays, because
                // the comparison is strict.
                if (tempSurfaceList.Count == 1)
                {
                    outInterPt = interRay.Org + interRay.Dir * interList[0].Value;
                    return tempSurfaceList[0];
                }
                else if (tempSurfaceList.Count > 1)
                {
                    AECRoofSurface selectSurface = null;
                    double nearestLambda = 1e+100;
                    for (int index = 0; index < tempSurfaceList.Count; ++index)
                    {
                        if (interList[index].Value < nearestLambda)
                        {
                            nearestLambda = interList[index].Value;
                            outInterPt = interRay.Org + interRay.Dir * nearestLambda;
                            selectSurface = tempSurfaceList[index];
                        }
                    }
                    return selectSurface;
                }
                // With no hit, null is returned and outInterPt is left as it was.
                return null;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
                return null;
            }
        }

        /// <param name="surfaceList"></param>
        /// <param name="viewRay"></param>
        /// <param name="outInterPt"></param>
        /// <returns></returns>
        public static AECRoofSurface PickRoofSurfaceGlobal(List<CyRoofSurface> surfaceList,
            Ray viewRay, ref Vector3 outInterPt)
        {
            try
            {
                // Same pick as PickRoofSurface, over plain CyRoofSurface polygons. The winner is
                // returned through its Tag.
                RayXYZ interRay = new RayXYZ(false, viewRay.origin, viewRay.direction);

                DoubleCollection interList = new DoubleCollection();
                List<CyRoofSurface> tempSurfaceList = new List<CyRoofSurface>();

                foreach (CyRoofSurface surface in surfaceList)
                {
                    if (surface != null)
                    {
                        PlanePN plane = new PlanePN(surface.Points[0],
                            surface.GetPolygonPlane().Normal);

                        double lambda = interRay.GetLambdaInterSection(plane);
                        if (lambda < 1.0E+100)
                        {
                            Vector3 interPoint = interRay.Org + interRay.Dir * lambda;
                            Poly2 polyFirst = new Poly2();
                            foreach (Vector3 vecValue in surface.Points)
                            {
                                polyFirst.Points.Add(new Vector2(vecValue.x, vecValue.y));
                            }
                            if (polyFirst.IsPointInside(new Vector2(interPoint.x, interPoint.y), true, false))
                            {
                                interList.Add(lambda);
                                tempSurfaceList.Add(surface);
                            }
                        }
                    }

                }
                // outInterPt is set even when the hit surface's Tag is not an AECRoofSurface, in
                // which case the result is null.
                if (tempSurfaceList.Count == 1)
                {
                    outInterPt = interRay.Org + interRay.Dir * interList[0].Value;
                    return tempSurfaceList[0].Tag as AECRoofSurface;
                }
                else if (tempSurfaceList.Count > 1)
                {
                    AECRoofSurface selectSurface = null;
                    double nearestLambda = 1e+100;
                    for (int index = 0; index < tempSurfaceList.Count; ++index)
                    {
                        if (interList[index].Value < nearestLambda)
                        {
                            nearestLambda = interList[index].Value;
                            outInterPt = interRay.Org + interRay.Dir * nearestLambda;
                            selectSurface = (tempSurfaceList[index]).Tag as AECRoofSurface;
                        }
                    }
                    return selectSurface;
                }
                return null;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
                return null;
            }
        }

        #endregion select

        #region method
        public static bool UpdateRoof(BaseRoofShape roofOld, BaseRoofShape roofNew)
        {
            try
            {
                // roofNew sits in the old roof's buffer only between InitializeUpdate and
                // FinalizeUpdate. RebuildTree, when handed the old roof as data, swaps the
                // sections in from that buffer.
                DormerToolBase.ClearRoofSurfaceBuffer();
                roofOld.InitializeUpdate();
                roofOld.ShapeProps.TheRoofBuffer = roofNew;
                roofOld.FinalizeUpdate(true);
                return true;
            }
            finally
            {
                if (roofOld != null && roofOld.ShapeProps != null)
                {
                    roofOld.ShapeProps.TheRoofBuffer = null;
                }
            }
        }

        /// <param name="doc"></param>
        /// <param name="foil"></param>
        /// <param name="undoText"></param>
        /// <param name="roofPoly"></param>
        /// <param name="defaultProperties"></param>
        public void CreateAndInsertRoof(Document doc, BFoil foil,
            string undoText, Poly3 roofPoly, RoofShapeProperties defaultProperties)
        {
            bool displayWasDisabled = false;
            try
            {
                BStory story = AECManager.GetStoryFromFoil(doc, foil);
                // A temporary roof is built from the polygon and the defaults and offered in the
                // dialog. Its dialog buffer, filled by PreparePageDialog, is what gets inserted.
                BaseRoofShape roof = new BaseRoofShape(doc, story, roofPoly, defaultProperties);

                if (DialogResult.OK == roof.ShowDialog(Application.MDIWindow))
                {
                    // Only on OK is this roof removed from the document. On cancel it stays and
                    // the temporary roof is disposed.
                    displayWasDisabled = doc.DisableAllViewMans(ViewManEnableToggleFlags.FlagViewMan3DAllRedrawing);
                    this.Document.Remove(this);
                    // Materials, rafter divide type, default crease and hall flag chosen in the
                    // dialog are copied into the buffer roof, and the materials also into the
                    // caller's defaults for later roofs.
                    defaultProperties.Materials.CopyValuesFrom(roof.RoofProps.Materials);
                    roof.ShapeProps.TheRoofBuffer.RoofProps.Materials.CopyValuesFrom(roof.RoofProps.Materials);
                    roof.ShapeProps.TheRoofBuffer.RoofProps.DefaultRafterDivideType = roof.RoofProps.DefaultRafterDivideType;
                    roof.RoofProps.DefaultCrease.CopyValuesTo(roof.ShapeProps.TheRoofBuffer.RoofProps.DefaultCrease);                            
                    roof.ShapeProps.TheRoofBuffer.ShapeProps.IsHallConstruction = roof.ShapeProps.IsHallConstruction;
                    
                    // From here on, roof is the buffer. Its own buffer is cleared and its document
                    // set before surfaces and solids are built.
                    roof = roof.ShapeProps.TheRoofBuffer;
                    roof.UpdateVisuMaterials();
                    roof.ShapeProps.TheRoofBuffer = null;
                    roof.Document = doc;
                    roof.RebuildSurfaces(true);                    
                    // The before-construct event fires before the solids are built, then the roof
                    // joins the story and is inserted with the given undo text.
                    AECEvents.FireOnInsertBaseObject(roof, new AECEventArgs(null, eAECEventArgsDescription.eBeforeConstructGeometrie));
                    roof.ConstructSolidGeometryEx(true, true);
                    
                    story?.AddRoof(roof);
                    doc.Insert(roof, foil, undoText); 
                }
                else
                {
                    roof.Dispose();
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
            finally
            {
                // View redrawing is enabled again only if this call disabled it.
                if (displayWasDisabled)
                {
                    doc.EnableAllViewMans(true);
                }
            }
        }

        #endregion method

        #region methods for BaseObject
        /// <returns></returns>
        public override object Clone()
        {
            // Gives the copy a fresh GUID. Unlike CloneWithChildren, it does not relink sections,
            // creases or dormers.
            BaseRoofShape roof = new BaseRoofShape(this);
            roof.objectGuid = Guid.NewGuid();
            return roof;
        }

        /// <param name="g"></param>
        public void SetObjectGuid(Guid g)
        {
            objectGuid = g;
        }

        /// <param name="srcSection"></param>
        /// <param name="destSection"></param>
        static void CopyRoofCraseReferences(BaseRoofSection srcSection, Section destSection)
        {
            // Pairs the crease data of destSection with the crease children of srcSection by index
            // and points each data object at its element's GUID. A count mismatch ends in the
            // catch.
            try
            {
                BaseObjectCollList creaseList = srcSection.FindChildren(typeof(BaseRoofCrease), false);
                for (int c = 0; c < destSection.RoofCreases.Count; c++)
                {
                    Crease desCrease = destSection.RoofCreases[c] as Crease;
                    BaseRoofCrease secCrease = creaseList[c] as BaseRoofCrease;
                    if (desCrease != null && secCrease != null)
                    {
                        desCrease.BaseObjectReference = secCrease.ObjectGuid;
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
        }


        /// <param name="roof"></param>
        /// <param name="sectionData1"></param>
        /// <param name="sectionData2"></param>
        /// <param name="clonedRoof"></param>
        private static void InsertRoofReferences(AECElement roof,
            Section sectionData1, Section sectionData2, AECElement clonedRoof)
        {
            // Walks roof and clonedRoof in parallel by section index. Wherever a section data
            // object points at an original section, it is redirected to the clone's section and
            // creases. Both trees must have the same shape.
            BaseObjectCollList sectionList1 = roof.FindChildren(typeof(BaseRoofSection), false);
            BaseObjectCollList sectionList2 = clonedRoof.FindChildren(typeof(BaseRoofSection), false);
            for (int sectionIndex = 0; sectionIndex < sectionList1.Count; sectionIndex++)
            {
                BaseRoofSection secGui1 = sectionList1[sectionIndex] as BaseRoofSection;
                BaseRoofSection secGui2 = sectionList2[sectionIndex] as BaseRoofSection;
                if (secGui1 != null && secGui2 != null)
                {
                    if (sectionData1 != null && sectionData1.BaseObjectReference == secGui1.ObjectGuid)
                    {
                        sectionData1.BaseObjectReference = secGui2.ObjectGuid;
                        CopyRoofCraseReferences(secGui2, sectionData1);
                    }
                    if (sectionData2 != null && sectionData2.BaseObjectReference == secGui1.ObjectGuid)
                    {
                        sectionData2.BaseObjectReference = secGui2.ObjectGuid;
                        CopyRoofCraseReferences(secGui2, sectionData2);
                    }

                    BaseObjectCollList dormerList1 = secGui1.FindChildren(typeof(BaseDormerShape), false);
                    BaseObjectCollList dormerList2 = secGui2.FindChildren(typeof(BaseDormerShape), false);
                    // Dormers of each matching section pair are handled by recursion, with the
                    // same two section data objects.
                    for (int doormerIndex = 0; doormerIndex < dormerList1.Count; doormerIndex++)
                    {
                        AECElement dormer1 = dormerList1[doormerIndex] as AECElement;
                        AECElement dormer2 = dormerList2[doormerIndex] as AECElement;
                        InsertRoofReferences(dormer1, sectionData1, sectionData2, dormer2);
                    }
                }
            }
        }

        /// <param name="roof"></param>
        /// <param name="secData1"></param>
        /// <param name="secData2"></param>
        /// <param name="clonedRoof"></param>
        public static void GetSectionGuidsFromClonedRoof(BaseRoofShape roof, Section secData1, Section secData2, BaseRoofShape clonedRoof)
        {
            InsertRoofReferences(roof, secData1, secData2, clonedRoof);
        }

        /// <summary>
        /// Dispatches on the concrete type. Any other roof element yields null.
        /// </summary>
        static BaseRoofSection FindRoofSection(AECRoofElement roofEle, Guid sectionReference)
        {
            if (roofEle is BaseRoofShape)
            {
                return ((BaseRoofShape)roofEle).FindRoofSection(sectionReference);
            }
            if (roofEle is BaseDormerShape)
            {
                return ((BaseDormerShape)roofEle).FindRoofSection(sectionReference);
            }
            return null;
        }

        /// <param name="a"></param>
        /// <param name="b"></param>
        internal static void CopyRoofCollectionRecursive(AECRoofElement a, AECRoofElement b)
        {
            // a receives the relinked data and b is the structure it mirrors. Sections are paired
            // by index over b's count, and each pair is handled in its own try, so one failure
            // skips only that section.
            try
            {
                BaseObjectCollList sectionList1 = a.FindChildren(typeof(BaseRoofSection), false);
                BaseObjectCollList sectionList2 = b.FindChildren(typeof(BaseRoofSection), false);
                for (int i = 0; i < sectionList2.Count; i++)
                {
                    try
                    {
                        BaseRoofSection section1 = sectionList1[i] as BaseRoofSection;
                        BaseRoofSection section2 = sectionList2[i] as BaseRoofSection;
                        if (section1 != null && section2 != null)
                        {
                            section1.Parent = a;

                            Section newSecData1 = section1.SectionProperties.Data;
                            // a's section data is reset to its own element: own GUID, parent a,
                            // and no opposite links. An opposite link is then set again only where
                            // b has one.
                            newSecData1.BaseObjectReference = section1.ObjectGuid;
                            newSecData1.OppositeSection = null;
                            newSecData1.OppoSection = null;

                            newSecData1.ParentObject = a;
                            newSecData1.SetParents();
                            RoofSectionProperties secData2 = section2.SectionProperties;
                            if (secData2.Data.OppositeSection != null)
                            {
                                Section opSecData = secData2.Data.OppositeSection as Section;
                                if (opSecData != null)
                                {
                                    // Maps b's opposite section to a by position: if b's section 0
                                    // faces b's section 2, a's section 0 gets a's section 2 data
                                    // as its opposite.
                                    BaseRoofSection newOpSection = FindRoofSection(b, opSecData.BaseObjectReference);
                                    int opSecIndex = sectionList2.IndexOf(newOpSection);
                                    if (opSecIndex >= 0)
                                    {
                                        BaseRoofSection opSec = sectionList1[opSecIndex] as BaseRoofSection;
                                        if (opSec != null)
                                        {
                                            newSecData1.OppositeSection = opSec.SectionProperties.Data;
                                        }
                                    }
                                }
                            }

                            BaseObjectCollList allCreases = section1.FindChildren(typeof(BaseRoofCrease), false);
                            foreach (IBaseObject iCrease1 in allCreases)
                            {
                                BaseRoofCrease crease1 = (BaseRoofCrease)iCrease1;
                                try
                                {
                                    Crease newCrease1 = crease1.CreaseProperties.Data;
                                    // Each crease takes its cut-point height as its height, and
                                    // points back at its element and at the relinked section data.
                                    newCrease1.Height = newCrease1.GetCutPointHeight;
                                    newCrease1.BaseObjectReference = crease1.ObjectGuid;
                                    newCrease1.ParentSection = (RoofSection)newSecData1;
                                }
                                catch (Exception ex)
                                {
                                    Logging.Log(b, ex);
                                }
                            }
                            // Dormers are relinked only when b is a roof shape. The recursive call
                            // for a dormer then has a dormer as b, so dormers inside dormers are
                            // not walked.
                            if (b is BaseRoofShape)
                            {
                                BaseObjectCollList dormerList1 = section1.FindChildren(typeof(BaseDormerShape), false);
                                BaseObjectCollList dormerList2 = section2.FindChildren(typeof(BaseDormerShape), false);
                                for (int doormerIndex = 0; doormerIndex < dormerList1.Count; doormerIndex++)
                                {
                                    BaseDormerShape dormer1 = dormerList1[doormerIndex] as BaseDormerShape;
                                    BaseDormerShape dormer2 = dormerList2[doormerIndex] as BaseDormerShape;
                                    if (dormer1 != null)
                                    {
                                        dormer1.ParentSection = section1.SectionProperties.Data;
                                        CopyRoofCollectionRecursive(dormer1, dormer2);
                                        DormerShapeProperties prps = dormer1.DormerProperties as DormerShapeProperties;
                                        if (prps != null)
                                        {
                                            prps.ClearBuffer();  // clear cached dormers (contain wrong parent reference)
                                        }
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        Logging.Log(b, ex);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(b, ex);
            }

        }



        /// <returns></returns>
        public override AECElement CloneWithChildren(TypeList types, bool recursive, Type recursiveStop, bool guidsBeOver)
        {
            // Always clones all children recursively: the types and recursive arguments are
            // replaced by null and true.
            BaseRoofShape clonedRoof = base.CloneWithChildren(null, true, recursiveStop, guidsBeOver) as BaseRoofShape;

            clonedRoof.Document = this.Document;
            clonedRoof.ParentStory = this.ParentStory;
            clonedRoof.CloneAndUpdateVisuMaterials();
           
            if (clonedRoof.ShapeProps != null)
            {
                // A dialog buffer carried over from the source is dropped, so the clone never
                // starts with a pending replacement.
                clonedRoof.ShapeProps.TheRoofBuffer = null;
            }
            // Parents are relinked and the sections copied into the clone's roof style, which is
            // then cleared. The clone's data are then relinked against this roof and its dormer
            // wall references copied.
            clonedRoof.RoofsectionsSetParent();
            clonedRoof.CopyValuesTo(clonedRoof.Roof);
            clonedRoof.Roof.Clear();

            CopyRoofCollectionRecursive(clonedRoof, this);
            CopyRoofPositions(clonedRoof);
            

            return clonedRoof;
        }

        private void CopyRoofPositions(BaseRoofShape clonedRoof)
        {
            // Pairs all dormer shapes of the clone and of this roof by index, nested ones
            // included. Each pair is handled in its own try, so a count mismatch only logs.
            BaseObjectCollList list1 = clonedRoof.FindChildren(typeof(BaseDormerShape), true);
            BaseObjectCollList list2 = FindChildren(typeof(BaseDormerShape), true);
            for (int a = 0; a < list2.Count; a++)
            {
                try
                {
                    BaseDormerShape d2 = list2[a] as BaseDormerShape;
                    BaseDormerShape d1 = list1[a] as BaseDormerShape;
                    d1.CopyWallReferences(d2);
                }
                catch (Exception ex)
                {
                    Logging.Log(null, ex);
                }
            }
        }
        #endregion

        #region methods iReshapeable


        public bool IsModifiableBy(ReshapeModifications modification)
        {
            // Every reshape modification is accepted.
            return true;
        }

        public bool AlwaysReshape3D
        {
            get
            {
                return false;
            }
        }

        public IGeo3D GeometricData
        {
            get
            {
                // Outline offered for reshaping, made of the start point of each section's
                // reference edge in section order. Reshape maps point i back to section i's start
                // and point i+1 to its end.
                Poly3 ply = new Poly3();

                foreach (IBaseObject iChildren in this.FindChildren(typeof(BaseRoofSection), false))
                {
                    BaseRoofSection section = iChildren as BaseRoofSection;
                    if (section != null)
                    {
                        ply.Points.Add(new Vector3(section.SectionProperties.Data.ReferenceEdge.p1));
                    }

                }

                ply.Closed = true;

                return ply;
            }
        }

        public Plane ReshapePlane
        {
            get
            {
                // The XY plane through the origin, with normal along z.
                return new Plane(Vector3.unitZ, Vector3.zeroVector);
            }
        }

        public bool IsReshapeableNumeric
        {
            get
            {
                return false;
            }
        }

        public AllowedReshapeViews AllowedViews
        {
            get
            {
                // Always 3D only. The setter ignores the value.
                return AllowedReshapeViews._3D_ONLY;
            }
            set
            {
            }
        }



        public bool ResizeAtOnce
        {
            get
            {
                return false;
            }
        }
        #endregion
        #region onActions

        /// <param name="sourceFoil"></param>
        /// <param name="destinationFoil"></param>
        public override void OnFoilChangedObject(BFoil sourceFoil, BFoil destinationFoil)
        {
            // move notch lines
            foreach (AECElement ele in Children.OfType<AECElement>())
            {
                // Moves each child and, through the static overload, all its descendants between
                // foils. Each one leaves the views before the foil change and enters them again
                // after it.
                Application.ActiveDocument.ViewManRemove(ele, false);
                sourceFoil.RemoveBaseObject(ele);
                destinationFoil.AddBaseObject(ele);
                Application.ActiveDocument.ViewManInsert(ele, false);
                if (ele.Children.Count > 0)
                {
                    OnFoilChangedObject(ele, sourceFoil, destinationFoil);
                }
            }
        }

        /// <summary>
        /// moves the children of parent (and theirs) from sourceFoil to destinationFoil
        /// </summary>
        private static void OnFoilChangedObject(AECElement parent, BFoil sourceFoil, BFoil destinationFoil)
        {
            foreach (AECElement ele in parent.Children.OfType<AECElement>())
            {
                Application.ActiveDocument.ViewManRemove(ele, false);
                sourceFoil.RemoveBaseObject(ele);
                destinationFoil.AddBaseObject(ele);
                Application.ActiveDocument.ViewManInsert(ele, false);
                if (ele.Children.Count > 0)
                {
                    OnFoilChangedObject(ele, sourceFoil, destinationFoil);
                }
            }
        }


        #endregion onActions
        #region PreparePage and apply data
        /// <param name="args"></param>
        public override IList PreparePageDialog(Torvolio.CyGUI.Base.CyDialogPageArgs args)
        {
            // When the position number question is declined, no page is prepared and null is
            // returned.
            if (BatiUtils.AskForChangeExistPosNumbers(this.Document))
            {
                // The dialog edits a full clone in the buffer; cancelling drops the buffer, so this
                // roof stays as it was and no later rebuild takes the buffer for it.
                ShapeProps.TheRoofBuffer = CloneWithChildren(null, true, null, true) as BaseRoofShape;
                // While this flag is set, the parameterless RebuildSurfaces does not rebuild.
                // OnAppliedData or a cancelled dialog clears it.
                ShapeProps.isInteractiveDialog = true;
                // The handler clears the buffer and flag when the dialog ends without OK. On OK
                // they stay for the apply and rebuild to consume.
                args.PageDialog.FinishedDialog += new CyFinishDialogEventHandler(PageDialog_FinishedDialog);
                // the dialog's copy of the properties takes its sections from the buffer; the roof itself keeps its own
                ShapeProps.InternRoofBuffer = true;
                IList pageData = base.PreparePageDialog(args);
                ShapeProps.InternRoofBuffer = false;
                return pageData;
            }
            else
            {
                return null;
            }
        }

        private void PageDialog_FinishedDialog(object sender, CyFinishDialogEventArgs e)
        {
            // Any result other than OK, cancel included, drops the buffer and ends the interactive
            // state.
            if (e.Result != DialogResult.OK)
            {
                ShapeProps.TheRoofBuffer = null;
                ShapeProps.isInteractiveDialog = false;
            }
        }


        public virtual void CopySectionPropertiesToTheRoofShapeStructure(RoofShapeProperties p)
        {
            // Creases are initialised, parented and computed, and their libraries evaluated,
            // before each section is applied to the section element its data reference names. The
            // cast throws for RoofSection data of any other type.
            foreach (RoofSection sec in p.RoofSections)
            {
                Section section = (Section)sec;

                section.InitCreasesOfSection();
                section.SetParents();
                section.CalcCreases();
                section.EvaluateCreaseLibraries();
                ChangeRoofSectionDeprecated(section);
            }
        }

        /// <summary>
        ///  used for manual creation of main roof (not via roof designer)
        /// </summary>
        /// <param name="p"></param>
        public virtual void ApplyDataToRoofShape(RoofShapeProperties p)
        {
            try
            {
                // Null properties are ignored, and errors while applying are only logged.
                if (p == null)
                {
                    return;
                }
                CopySectionPropertiesToTheRoofShapeStructure(p);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }
        #region overrides

        internal void ApplyDataToRoofShapeHelp(RoofShapeProperties p)
        {
            // Dialog data go into the buffer roof, not this one, together with the default
            // crease's cladding for all non-dormer creases. This roof changes only when a rebuild
            // swaps the buffer's sections in.
            if (p == null || p.TheRoofBuffer == null)
            {
                return;
            }
            p.TheRoofBuffer.ApplyDataToRoofShape(p);
            p.TheRoofBuffer.CopyCladdingData(p.DefaultCrease as Crease);
        }

        /// <summary>
        /// Called from CyDialog if the user presses OK
        ///
        /// and the Initialize() function was called from the same dialog before.
        /// </summary>
        /// <param name="data">The Data that is to be applied on this instance.</param>
        /// <param name="eventArgs">Specifies Details of the ApplyDate() call.</param>
        public override bool ApplyDataToObject(CyDialogData data, CyDialogChangeEventArgs eventArgs)
        {
            // The buffer is updated before the base applies the data and notifies.
            ApplyDataToRoofShapeHelp(data as RoofShapeProperties);
            return base.ApplyDataToObject(data, eventArgs);
        }

        /// <summary>
        /// Like ApplyDateToObject(DialogData,DialogDataApplyEventsArgs) but takes an entire collection.
        /// </summary>
        /// <param name="dataObjects">A collection of dialog data objects.</param>
        /// <param name="eventArgs">Specifies Details of the ApplyDate() call.</param>
        public override bool ApplyDataToObject(IList dataObjects, CyDialogChangeEventArgs eventArgs)
        {
            // The first RoofShapeProperties in the list is used. With none, the helper gets null
            // and does nothing.
            RoofShapeProperties prp = null;
            foreach (object data in dataObjects)
            {
                prp = data as RoofShapeProperties;
                if (prp != null)
                {
                    break;
                }
            }
            ApplyDataToRoofShapeHelp(prp);
            return base.ApplyDataToObject(dataObjects, eventArgs);
        }

        /// <summary>
        /// Called by ApplyDataToObject (Notifies Document)
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);
            // The interactive flag is cleared both on this roof's properties and on every applied
            // RoofShapeProperties, since the dialog worked on copies.
            this.ShapeProps.isInteractiveDialog = false;

            if (eventArgs.DataObjects != null)
                foreach (object data in eventArgs.DataObjects)
                {
                    RoofShapeProperties prp = data as RoofShapeProperties;
                    if (prp != null)
                    {
                        prp.isInteractiveDialog = false;
                    }
                }
        }

        /// <returns></returns>
        public override object CloneUndo()
        {
            // The undo copy is a full clone with children, built the same way as the dialog
            // buffer.
            BaseRoofShape roof = this.CloneWithChildren(null, true, null, true) as BaseRoofShape;
            return roof;
        }


        /// <param name="info"></param>
        /// <param name="context"></param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Adds nothing beyond the base. Chimneys, layers and dialog state are not written
            // here.
            base.GetObjectData(info, context);
        }
        #endregion overrides
        #endregion



        #region methods for nc

        /// <summary>
        /// first step for shadow used in collars solid calculation
        /// </summary>
        /// <param name="collars"></param>
        public override void ClearOutsideCollars(ref RayXYZArray collars)
        {
            // Outline made of the sections' start points. With fewer than three, the collars are
            // left untouched.
            BaseObjectCollList sections = FindChildren(typeof(BaseRoofSection), false);
            Poly3 store = new Poly3();
            foreach (IBaseObject iSection in sections)
            {
                BaseRoofSection section = (BaseRoofSection)iSection;
                store.Points.Add(section.SectionProperties.Data.ReferenceEdge.p1);
            }
            if (store.Points.Count < 3) return;

            RayXYZArray newArray = new RayXYZArray();

            // Only rays with both ends inside the outline are kept. A ray from inside to outside
            // is dropped, and the caller's array is replaced by the filtered one.
            foreach (RayXYZ ray in collars.Rays)
            {
                bool start = !store.IsPointInside(ray.Org);
                bool end = !store.IsPointInside(ray.End);
                if (!start && !end)
                {
                    newArray.Add(ray);
                }
            }
            collars = newArray;
        }

        /// <summary>
        ///  second step for shadow used in collars solid calculation
        /// </summary>
        /// <param name="purlins"></param>
        public override void ClippPurlins(RayXYZArray purlins)
        {
            try
            {
                // The sections' reference edges form the border lines that the base clips the
                // purlins against.
                Line2List purlinBorderList = new Line2List();
                foreach (IBaseObject iSection in FindChildren(typeof(BaseRoofSection), false))
                {
                    BaseRoofSection dormer = (BaseRoofSection)iSection;
                    Line2 newLine = new Line2(dormer.SectionProperties.Data.ReferenceEdge);
                    purlinBorderList.Add(newLine);
                }
                base.ClippPurlins(purlinBorderList, purlins);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        #endregion methods for nc
        #region implements & update
        /// <param name="withDormers"></param>
        /// <param name="toTop"></param>
        /// <param name="roofLayer"></param>
        /// <param name="matID"></param>
        /// <returns></returns>
        public override Solid CreateInverseRoofSolid(bool withDormers, bool toTop, CyRoofStyle roofLayer, int matID)
        {
            try
            {
                // Starts from the roof's inverse solid without dormers, then adds or cuts each
                // dormer, nested ones included, depending on withDormers, toTop and whether the
                // dormer has a base polygon.
                Solid returnSolid = base.CreateInverseRoofSolid(toTop, roofLayer,
                    eRoofSolidDormerType.eRoofSolidWithoutDormer, matID, matID, 0);
                SolidObjCollection solidObjList = new SolidObjCollection();
                bool tryAgain = false;
                BaseObjectCollList dormerList = FindChildren(typeof(BaseDormerShape), true);
                for (int i = 0; i < dormerList.Count; i++)
                {
                    BaseDormerShape dormer = (BaseDormerShape)dormerList[i];
                    Poly3List outLineList_ = dormer.GetBasePolygon(roofLayer, roofLayer.Min.z - 1);
                    // A dormer with a base polygon contributes its inverse dormer solid:
                    // subtracted when toTop, united otherwise.
                    if (withDormers && outLineList_ != null)
                    {
                        Solid subSolidFirst = dormer.CreateInverseDormerSolid(outLineList_, roofLayer, matID);
                        if (subSolidFirst != null)
                        {
                            if (toTop)
                                returnSolid.Difference(subSolidFirst);
                            else
                                returnSolid.Union(subSolidFirst);
                        }
                    }
                    else if (withDormers && outLineList_ == null)
                    {
                        // For a dormer without a base polygon, the layer's z range is widened by 1
                        // on each side only for this call, so 0 to 5 becomes -1 to 6. It is
                        // restored right after, because roofLayer is the caller's object.
                        roofLayer.Min.z--;
                        roofLayer.Max.z++;
                        Solid subSolid = dormer.CreateInverseRoofSolid(toTop, roofLayer,
                            eRoofSolidDormerType.eRoofSolidOnlyDormer, matID, matID, tryAgain ? 0.001 : 0);
                        roofLayer.Min.z++;
                        roofLayer.Max.z--;
                        Solid backup = (Solid)returnSolid.Clone();
                        if (subSolid != null)
                        {
                            returnSolid.Union(subSolid);
                            // On the first union that fails the integrity test, the whole loop
                            // restarts (i = -1, then continue) with the base solid and every later
                            // dormer solid using a 0.001 offset. tryAgain stays true, so this
                            // happens at most once.
                            if (tryAgain == false && returnSolid.IntegrityTest == false)
                            {
                                tryAgain = true;
                                i = -1;
                                subSolid.Dispose();
                                returnSolid.Dispose();
                                returnSolid = base.CreateInverseRoofSolid(toTop, roofLayer,
                                    eRoofSolidDormerType.eRoofSolidWithoutDormer, matID, matID, 0.001);
                                continue;
                            }
                        }
                        backup.Dispose();
                    }
                }
                // Errors return null, not a partial solid.
                return returnSolid;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        /// <param name="childElement"></param>
        /// <param name="undoRedo"></param>
        /// <returns></returns>
        public override int AddChildElement(IAECElement childElement, bool undoRedo)
        {
            // A roof window is refused with -1 when its crease belongs to another roof, or when a
            // direct window child already lies within 0.005 in XY. Origins (1.000, 2.000) and
            // (1.003, 2.000) are 0.003 apart, so the second is refused.
            if (childElement is BaseRoofWindow)
            {
                BaseRoofWindow window = childElement as BaseRoofWindow;
                if (window != null)
                {
                    try
                    {
                        if (!window.ParentRoofCrease.ParentRoof.Equals(this))
                        {
                            Trace.WriteLine("WARNING: wrong parent roof");
                            return -1;
                        }
                        BaseObjectCollList windoowList = FindChildren(typeof(BaseRoofWindow), false);
                        if (windoowList.Count > 0)
                        {
                            Vector2 origin = new Vector2(window.Transformation.Matrix.Origin);
                            foreach (IBaseObject wi in windoowList)
                            {
                                BaseRoofWindow troWindow = (BaseRoofWindow)wi;
                                double dist = new Vector2(troWindow.Transformation.Matrix.Origin).GetDistanceTo(origin);
                                if (dist < 0.005)
                                {
                                    return -1;
                                }
                            }
                        }
                    }
                    catch(Exception ex)
                    {
                        Logging.Log(this, ex);
                    }
                }
            }

            int index = base.AddChildElement(childElement, undoRedo);
            // After the base adds it, a section child is tied to this roof through its data.
            TreatRoofElementAsSectionPart(childElement, this);
            return index;
        }

        internal static void TreatRoofElementAsSectionPart(IAECElement childElement, AECElement destRoot)
        {
            try
            {
                // Only sections are handled: their data get destRoot as parent and their own GUID
                // as reference, and their dormers are pointed at the section's current data. Other
                // children are left alone.
                BaseRoofSection sec = childElement as BaseRoofSection;
                if (sec != null)
                {
                    Section destSectionData = sec.SectionProperties.Data;
                    destSectionData.ParentObject = destRoot;
                    destSectionData.BaseObjectReference = sec.ObjectGuid;
                    destSectionData.SetParents();
                    foreach (IBaseObject iDormer in sec.FindChildren(typeof(BaseDormerShape), false))
                    {
                        // sync dormers with actual section
                        BaseDormerShape dormer = (BaseDormerShape)iDormer;
                        dormer.ParentSection = sec.SectionProperties.Data;
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
        }

        /// <param name="viewMan"></param>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            try
            {
                if (viewMan != null)
                {
                    #region top views
                    // In top views, the first non-null view map supplies the AEC view properties.
                    // Without one, the active view map is used.
                    if (viewMan is ViewManTopView)
                    {
                        ViewMap2D topViewMap = null;
                        foreach (IViewMap iViewMap in (ViewMapCollList)viewMan)
                        {
                            ViewMap2D viewMap = (ViewMap2D)iViewMap;
                            if (viewMap != null)
                            {
                                topViewMap = viewMap; // first one
                                break;
                            }
                        }

                        ViewAECProperties viewAECProps = null;

                        try
                        {
                            if (topViewMap != null)
                            {
                                viewAECProps =
                                        topViewMap.ViewFoil.Properties.GetTypedObject(typeof(ViewAECProperties))
                                        as ViewAECProperties;
                            }
                            else
                            {
                                viewAECProps =
                                        Application.ActiveViewMap.ViewFoil.Properties.GetTypedObject(typeof(ViewAECProperties))
                                        as ViewAECProperties;
                            }
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);
                        }

                        if (viewAECProps != null)
                        {
                            // Replacement drawing is used only when the roof subtype is visible
                            // and the view asks for it. Otherwise the solid 2D representation is
                            // drawn with the roof surface line and fill settings.
                            if (viewMan.ViewVisibilities.IsObjectSubTypeVisible(this, 0) &&
                                    viewAECProps.RoofUseReplacementDraw == true)
                            {
                                RoofReplacementDraw drawDevice = new RoofReplacementDraw(this);
                                drawDevice.Insert2DRep(viewMan, viewAECProps);
                                drawDevice.Insert2DRep_Isobaric(viewMan, viewAECProps);
                            }
                            else
                            {
                                InsertSolid2DRep(viewMan, viewAECProps.RoofSurfaceLineProps,
                                    viewAECProps.RoofSurfaceFillProps);
                            }
                        }
                        else
                        {
                            // Without view properties, the raw surfaces outside dormers are drawn,
                            // plus only those holes with at least three points that come from
                            // dormers.
                            foreach (IBaseObject iSurface in FindChildren(
                                typeof(BaseRoofSurface), true, typeof(BaseDormer)))
                            {
                                BaseRoofSurface surface = (BaseRoofSurface)iSurface;
                                CyRoofSurface roofSurface = surface.RoofSurface;
                                if (roofSurface != null)
                                {
                                    viewMan.InsertPoly3Ex(this, new Poly3Ex(roofSurface),
                                        new LineProperties(), new HatchFillProperties(), V2DObjectBehaviorFlags.Visible |
                                        V2DObjectBehaviorFlags.Modifiable | V2DObjectBehaviorFlags.Selectable);

                                    if (roofSurface.Holes != null)
                                    {
                                        foreach (Poly3 holePly in roofSurface.Holes)
                                        {
                                            if (holePly.Points.Count >= 3)
                                            {
                                                CyRoofSurface block = holePly as CyRoofSurface;
                                                if (block != null && block.IsFromDormer == true)
                                                    viewMan.InsertPoly3Ex(this, new Poly3Ex(holePly),
                                                        new LineProperties(), new HatchFillProperties(), V2DObjectBehaviorFlags.Visible |
                                                        V2DObjectBehaviorFlags.Modifiable | V2DObjectBehaviorFlags.Selectable);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    #endregion
                    #region sections
                    // Section views always draw the solid representation with default line and
                    // fill, independently of the top view branch.
                    if (viewMan is ViewManSection)
                    {
                        InsertSolid2DRep(viewMan, LineProperties.Default, HatchFillProperties.Default);
                    }
                    #endregion sections
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <param name="viewMan"></param>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            base.Insert3DRep(viewMan);
        }
        #endregion
        #region methods for AECElement

        /// <param name="modification"></param>
        /// <returns></returns>
        public override bool IsMutableBy(Modifications modification)
        {
            // Move, rotate, mirror and transform are accepted, alone or combined. Any other
            // modification is refused.
            if (FlagSet.AnyFlagsSet(modification, Modifications.Move))
            {
                return true;
            }
            if (FlagSet.AnyFlagsSet(modification, Modifications.Rotate | Modifications.Mirror))
            {
                return true;
            }
            if (FlagSet.AnyFlagsSet(modification, Modifications.Transform))
            {
                return true;
            }
            return false;
        }

        #endregion methods for AECElement

   
        /// <param name="matrix"></param>
        private void TransformRecursive(Matrix4 matrix)
        {

            try
            {
                // all dormers must be recalculated because they depend on widh of roof sections
                ShapeProps.ClearBuffer();
                // Chimneys are collected again, so later hole cutting uses current positions.
                CollectChimneys();


                // Only reference edges, dormer section coordinates and NC node elements are
                // transformed. Surfaces and solids come from the RebuildTree that the callers run
                // afterwards.
                foreach (IBaseObject iSection in FindChildren(typeof(BaseRoofSection), false))
                {
                    BaseRoofSection section = (BaseRoofSection)iSection;
                    section.SectionProperties.Data.ReferenceEdge.Transform(matrix);
                    foreach (IBaseObject iDormer in section.FindChildren(typeof(BaseDormerShape), false))
                    {
                        BaseDormerShape dormer = (BaseDormerShape)iDormer;
                        dormer.SetSectionCoordinates(section);
                    }
                }
                foreach (IBaseObject iNcElement in this.FindChildren(null, true))
                {
                    BaseObject baseObject = (BaseObject)iNcElement;
                    if (baseObject is AECNcNodeElement)
                    {
                        ((AECNcNodeElement)baseObject).TransformCoordinates(matrix);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }


        public override void Move(Vector3 translation, bool createUndoEntry)
        {

            // Grouped objects stop after the base move. Otherwise only the XY part moves the
            // sections: a translation of (2, 3, 1.5) shifts them by 2 and 3.
            base.Move(translation, createUndoEntry);
            if (IsGroupObject)
            {
                return;
            }
            // Remove, transform, rebuild and reinsert run in this order, and the tree returns to
            // the foil it was on.
            BFoil foil = Foil;
            RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
            TransformRecursive(Matrix4.Translation(translation.x, translation.y, 0.0));
            RebuildTree((BaseRoofShape)this, null);
            InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil, true);       
        }

        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            // Same remove, transform, rebuild and reinsert sequence as Move, with the rotation
            // applied in all three axes.
            Matrix4 matrix = Matrix4.Rotation(center, axis, angle);
            BFoil foil = Foil;
            RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
            TransformRecursive(matrix);                   
            RebuildTree((BaseRoofShape)this, null);
            InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil, true);
        }

        public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
        {
            // The undo entry is recorded before any geometry changes.
            if (createUndoEntry)
            {
                Document.DocUndoManager.AddElement(this);
            }

            Matrix4 mirrorMatrix = new Matrix4();
            mirrorMatrix.InitMirrored(center, axis);

            BaseObjectCollList sectionList = FindChildren(typeof(BaseRoofSection), false);

            // transform outline polygon
            Poly3 outline = new Poly3();
            foreach (IBaseObject iSection in sectionList)
            {
                BaseRoofSection section = (BaseRoofSection)iSection;
                outline.Points.Add(new Vector3(section.SectionProperties.Data.ReferenceEdge.p1));
            }
            outline.Closed = true;
            outline.Transform(mirrorMatrix);
            // Reflection reverses the point order, and the Winding setter brings it back to
            // counterclockwise.
            outline.Winding = Util.WindingRule.CounterClock; // must be counterclock wise
            // Section k receives the edge from point k-1 to point k, wrapping at the start. With
            // four sections, section 0 gets P3 to P0, section 1 gets P0 to P1, and so on.
            int srcIndex = outline.PointCount - 1;
            int destIndex = 0;

            foreach (IBaseObject iSection in sectionList)
            {
                BaseRoofSection section = (BaseRoofSection)iSection;
                if (destIndex >= outline.PointCount)
                {
                    break;
                }
                int destIndex2 = srcIndex + 1;
                if (destIndex2 >= outline.PointCount)
                {
                    destIndex2 = 0;
                }
                section.SectionProperties.Data.ReferenceEdge.p1.CopyValuesFrom(outline.Points[srcIndex]);
                section.SectionProperties.Data.ReferenceEdge.p2.CopyValuesFrom(outline.Points[destIndex2]);
                srcIndex++;
                if (srcIndex >= outline.PointCount)
                {
                    srcIndex = 0;
                }
                destIndex++;
                foreach (IBaseObject iDormer in section.FindChildren(typeof(BaseDormerShape), false))
                {
                    BaseDormerShape dormer = (BaseDormerShape)iDormer;
                    dormer.SetSectionCoordinates(section);
                }
            }

            foreach (IBaseObject iNcElement in this.FindChildren(null, true))
            {
                BaseObject baseObject = (BaseObject)iNcElement;
                if (baseObject is AECNcNodeElement)
                {
                    ((AECNcNodeElement)baseObject).TransformCoordinates(mirrorMatrix);
                }
            }

            // Unlike Move, the tree stays in the document. Delegates are set, surfaces and solids
            // rebuilt, and the update runs through UpdateTree without undo.
            this.InitDelegates(TreeMutationReason.REQUEST_FROM_BEAM);
            RebuildSurfaces(true);
            ConstructSolidGeometryEx(true, false);

            object updateData = this.GetUpdateData(TreeMutationReason.REQUEST_FROM_BEAM);
            this.UpdateTree(Document.UndoMode.eDisableUndo, updateData, false, true, false);
        }



        /// <param name="matrix"></param>
        /// <param name="createUndoEntry"></param>
        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
            // Same sequence as Rotate, for any matrix. AfterGroupsElementDocInserted uses it to
            // undo and reapply group transforms.
            BFoil foil = Foil;
            RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
            TransformRecursive(matrix);
            RebuildTree((BaseRoofShape)this, null);
            InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil, true);
        }

        /// <param name="reshapeData"></param>
        /// <param name="createUndoEntry"></param>
        public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
        {
            // The base handles the reshape first. The roof then rebuilds from the new outline.
            base.Reshape(reshapeData, createUndoEntry);
            Poly3 bResizeGeo = reshapeData.newGeo as Poly3;
            Poly3 sResizeGeo = reshapeData.oldGeo as Poly3;

            // point count has changed
            if (GetType() == typeof(BaseRoofShape) && bResizeGeo != null && sResizeGeo != null &&
                bResizeGeo.PointCount != sResizeGeo.PointCount)
            {
                BFoil foil = Foil;
                RoofShapeProperties props = (RoofShapeProperties)Application.BaseProps.FindBaseProperties(
                    typeof(BaseRoofShape), 0);
                // Properties without a material list are replaced by fresh defaults, which bring
                // their own materials.
                if (props == null || props.Materials == null)
                {
                    props = new RoofShapeProperties();

                }
                // Properties with an empty material list get default materials, and visualization
                // materials are always instantiated before the dialog opens.
                if (props.Materials.Count <= 0)
                {
                    props.CreateDefaultMaterials();
                }
                props.Materials.InstantiateVisuMaterials(true);
                CreateAndInsertRoof(Document, foil, Strings.strChangedRoof, bResizeGeo, props);
                return;
            }


            if (bResizeGeo == null)
                return;

            BaseObjectCollList sectionList = FindChildren(typeof(BaseRoofSection), false);
            // Otherwise point i must belong to section i, so any count mismatch aborts without
            // change.
            if (bResizeGeo.PointCount != sectionList.Count)
                return;


            for (int i = 0; i < sectionList.Count; i++)
            {
                BaseRoofSection section = sectionList[i] as BaseRoofSection;
                if (section != null)
                {
                    // Section i runs from point i to the next, wrapping: with four points, section
                    // 3 gets P3 to P0.
                    int i2 = (i + 1) % bResizeGeo.PointCount;
                    section.SectionProperties.Data.ReferenceEdge.p1.CopyValuesFrom(bResizeGeo.Points[i]);
                    section.SectionProperties.Data.ReferenceEdge.p2.CopyValuesFrom(bResizeGeo.Points[i2]);
                }
            }

            UpdateTree(Document.UndoMode.eDisableUndo, this, false, true, false);
        }

        public void FireBaseObjectModifiedEventObjectChanged()
        {
            FireBaseObjectModifiedEvent(BaseObjectEventDescription.ObjectChanged, null, true);
        }

        /// <summary>
        /// UpdateModified treats ObjectChanged from a roof shape carrying a roof as data by calling
        /// Replace with it, so this swaps roofBuffer's sections into this roof.
        /// </summary>
        public void CallUpdateModifiedObjectChanged(BaseRoofShape roofBuffer)
        {
            UpdateModified(
                new BaseObjectEventArgs(this, BaseObjectEventDescription.ObjectChanged, roofBuffer));
        }

        public void InsertRoofWindow(Document doc, BFoil foil,
            BaseRoofWindow window, string undoText)
        {
            bool disableMans = BatiUtils.GetDisableAllViewMans(doc);
            try
            {
                // One undo entry restores the whole roof. The tree leaves the document, gets the
                // window, is rebuilt with progress and goes back onto the given foil.
                Document.DocUndoManager.AddOneEntry(UndoManager.UndoType.eRestoreElement, this, undoText);
                RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

                AddChildElement(window, false);
                RebuildSurfaces(true);         
                ConstructSolidGeometryEx(true, true);
                InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil, true);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                if (disableMans)
                {
                    doc.EnableAllViewMans(true);
                }
            }
        }

        public void SetAngelAndValleyReferences()
        {
            // A new statical structure is built for each call and sets angle and valley
            // references.
            RoofStaticalStructure staticalStructure = new RoofStaticalStructure(this);
            staticalStructure.AngelAndValleySetReferences();
        }

        #region methods for CyBaseProperties

        /// <param name="nameCase"></param>
        /// <returns></returns>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            // All cases return the same resource string.
            switch (nameCase)
            {
                case TypeNameCase.Upper:
                    return ResourceHelper.GetString("strBaseRoofShape");
                case TypeNameCase.Lower:
                    return ResourceHelper.GetString("strBaseRoofShape");
                default:
                    return ResourceHelper.GetString("strBaseRoofShape");
            }
        }
        #endregion methods for CyBaseProperties
        #region events
        internal void CalcRoofEdgeInfos()
        {
            try
            {
                // Edge infos are computed for the roof style and for each cladding layer that
                // exists.
                if (Roof != null)
                {
                    CalcRoofEdgeInfo calcRoof = new CalcRoofEdgeInfo(Roof);
                    calcRoof.Calc();
                }
                if (RoofCladdingBottom != null)
                {
                    CalcRoofEdgeInfo calcRoof = new CalcRoofEdgeInfo(RoofCladdingBottom);
                    calcRoof.Calc();
                }
                if (RoofCladdingTop != null)
                {
                    CalcRoofEdgeInfo calcRoof = new CalcRoofEdgeInfo(RoofCladdingTop);
                    calcRoof.Calc();
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }


        /// <param name="eventArgs"></param>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
            try
            {
                // When the base fails, the roof-specific handling below is skipped.
                base.UpdateModified(eventArgs);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return;
            }

            try
            {
                // Only events sent by a roof shape are handled, and each one drops the dormer
                // surface buffer.
                if (eventArgs.Sender is BaseRoofShape)
                {
                    // global reference buffers must be deleted after every buffer relevant event
                    DormerToolBase.ClearRoofSurfaceBuffer();
                    switch (eventArgs.Description)
                    {
                        case BaseObjectEventDescription.VisibilityChanged:
                            break;
                        case BaseObjectEventDescription.Value:
                        case BaseObjectEventDescription.Material:
                            break;
                        case BaseObjectEventDescription.ObjectChanged:
                            // Redraws are suspended and accumulated while a roof carried in the
                            // event replaces this one's sections. Clipping is switched on and the
                            // element is re-registered as changed afterwards.
                            bool viewManDisabled = Document.DisableAllViewMans(ViewManEnableToggleFlags.FlagViewMan3DAllRedrawing | ViewManEnableToggleFlags.AccumulateUpdates);
                            if (eventArgs.Data is BaseRoofShape)
                            {
                                Replace(eventArgs.Data as BaseRoofShape);
                                AECManager.EnableClipping();
                                AECManager.ChangeElement(this, false);
                            }
                            if (viewManDisabled)
                            {
                                Document.EnableAllViewMans(true);
                            }
                            break;
                        // Only reactive crease changes recompute purlins, angle and valley
                        // references and solids, without statical structure or timber details.
                        case BaseObjectEventDescription.Crease:
                            if (eventArgs.Reactive)
                            {                               
                                ComputePurlins();
                                SetAngelAndValleyReferences();
                                ConstructSolidGeometryEx(false, false, false);
                            }
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }
        #endregion

        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
        }

        /// <summary>
        /// Undo and Redo of a change put the roof the step kept in its place (after Undo the roof's copy, CloneUndo,
        /// whose roof style is cleared and which has no solids): once the step's objects are all back, it is built as a
        /// roof read from a file is, its beams (the timbers of the extended roof), battens, holes and verges, copied without
        /// solids, too; they went into the views without solids, so the views take the built tree again.
        /// </summary>
        protected override void OnDocumentUndoRedo(Document sender, UndoRedoData undoRedoData)
        {
            base.OnDocumentUndoRedo(sender, undoRedoData);
            // Runs only for Changed entries whose cloned objects include this roof.
            if (undoRedoData.UndoRedoEntry.TheType == UndoManager.UndoType.Changed && undoRedoData.UndoRedoEntry.ClonedObjStack.Contains(this))
            {
                OnReconstructSolidGeometry();
                // NC nodes rebuild their solids, and battens, openings and BaseRoofDragg elements
                // rebuild their geometry, before the roof leaves and re-enters the views.
                foreach (IBaseObject child in FindChildren(null, true))
                {
                    (child as AECNcNodeElement)?.OnReconstructSolidGeometry();
                    if (child is BeamBattens || child is RoofOpening || child is BaseRoofDragg)
                        ((AECElement)child).ConstructSolidGeometry();
                }
                RemoveFromViewMans(Document.UndoMode.None);
                InsertToViewMans();
            }
        }


        public override void OnReconstructDormerReferences()
        {
            Trace.WriteLine("---> TODO::BaseRoofShape::OnReconstructDormerReferences"); 
        }

        public override void OnReconstructSolidGeometry()
        {
            // With fewer than three sections no geometry is built. A one-shot handler removes the
            // roof from the document once loading finishes.
            if (FindChildren(typeof(BaseRoofSection), false).Count < 3)
            {
                Application.DocManager.DocumentLoaded += new DocumentEventHandler(Application_DocManager_DocumentLoaded);
                return;
            }        
            FireBeforeConstructGeometrie();
            // Inside a merge group, only the event fires here and building is left to the group.
            if(FindParent(typeof(BaseRoofMergeGroup)) != null)
            {
                return;
            }
            CollectChimneys();
            // Solids and angle and valley references are built only when the surfaces were
            // rebuilt.
            if (RebuildSurfaces(true))
            {
                ConstructSolidGeometryEx(false, false);
                SetAngelAndValleyReferences();
            }
        }

        internal static void RecalcRoofPolygons(AECRoofElement roof)
        {
            // Surfaces below nested roof elements are skipped. Each surface is handled in its own
            // try.
            foreach (IBaseObject iSurface in roof.FindChildren(typeof(BaseRoofSurface), 
                true, typeof(AECRoofElement)))
            {
                BaseRoofSurface surface = (BaseRoofSurface)iSurface;
                try
                {
                    BaseRoofCrease crease = surface.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
                    if (crease == null)
                        continue;
                    Crease data = crease.CreaseProperties.Data;
                    // Surfaces of verge creases get no polygon. Any other surface takes the crease
                    // polygon at its own index among the crease's surface children: the second
                    // child takes surfaceList[1]. An index out of range keeps the old polygon.
                    if (data.IsVerge)
                    {
                        surface.RoofSurface = null;
                    }
                    else
                    {
                        BaseObjectCollList SurfaceList = crease.FindChildren(typeof(BaseRoofSurface), false);
                        Poly3List surfaceList = data.GetSurfaces();
                        int index = SurfaceList.IndexOf(surface);
                        if (index >= 0 && index < surfaceList.Count)
                        {
                            surface.RoofSurface = surfaceList[index] as CyRoofSurface;
                        }
                    }
                    surface.ConstructSolidGeometry();
                }
                catch (Exception ex)
                {
                    Logging.Log(roof, ex);
                }
            }
        }

        public override void OnDeserializationFinished()
        {
            base.OnDeserializationFinished();
            // Surfaces are relinked to their crease polygons right after loading.
            RecalcRoofPolygons(this);            
        }

        #region roof structure

        public override NcTree CreateRoofStructureTree()
        {
            NcTree tree;
            try
            {
                // Normal roofs build the tree from the current section data. Free timber work
                // instead gathers the bough of every NC node below the roof under one new root.
                if (!ShapeProps.IsFreeTimberWork)
                {
                    RoofsectionsSetParent();
                    CopyValuesTo(Roof);
                    tree = CreateTree();
                }
                else
                {
                    NcTree freeTree = new NcTree();
                    foreach (IBaseObject iObject in FindChildren(null, true, null))
                    {
                        AECNcNodeElement node = iObject as AECNcNodeElement;
                        if (node != null)
                        {
                            freeTree.Root.InsertBough(node.Bough);
                        }
                    }
                    tree = freeTree;
                }
            }
            catch (Exception ex)
            {
                // Failures yield an empty tree, so callers never get null.
                Logging.Log(this, ex);
                tree = new NcTree();
            }
            return tree;
        }

        public override void ShowTimberPartsList()
        {
            try
            {
                NcTree tree = CreateRoofStructureTree();
                // The parts list opens only when the tree produces solids. The form is disposed
                // when it closes.
                if (tree != null && tree.CreateSolids(null) != null)
                {
                    using (FormTimberPartsListExample form = new FormTimberPartsListExample(tree))
                    {
                        form.ShowDialog();
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        public override void CopyValuesTo(CyRoofStyle destination)
        {
            // The destination is cleared and refilled with one roof section per direct section.
            // Dormers are numbered from 1 across all sections: two on section 0 get 1 and 2, and
            // one on section 1 gets 3.
            destination.Clear();
            destination.BaseObjectReference = this;
            int dormerIndex = 1;
            foreach (IBaseObject iSection in FindChildren(typeof(BaseRoofSection), false))
            {
                BaseRoofSection section = (BaseRoofSection)iSection;
                CyRoofSection roofSection = new CyRoofSection(section.SectionProperties.Data.ReferenceEdge);
                section.CopyValuesTo(roofSection);
                destination.AddSection(roofSection);
                BaseObjectCollList dormerList = section.FindChildren(typeof(BaseDormerShape), false);
                if (dormerList.Count > 0)
                {
                    foreach (IBaseObject iDormer in dormerList)
                    {
                        ((BaseDormerShape)iDormer).CopyValuesToCyRoof(roofSection, destination, dormerIndex++);
                    }
                }
            }
        }

        public override bool RebuildSurfaces()
        {
            // Rebuilds only when the roof style has no sections and no dialog is running, and
            // always reports true.
            if (Roof.Sections.Count < 1 && !ShapeProps.isInteractiveDialog)
            {
                RebuildSurfaces(true);
            }
            return true;
        }

        protected override void InitRoofLayers()
        {
            base.InitRoofLayers();
            // The help layer is cleared together with the base layers.
            roofHelpLayer = null;
        }

        private bool ComputeDoubleRoofLayers()
        {
            // Both layers and every crease's link to them are reset first, so creases without a
            // double roof end with no link.
            roofDoubleLayer = null;
            roofDoubleLayerBottom = null;
            BaseObjectCollList creaseList = FindChildren(typeof(BaseRoofCrease), true);
            if (creaseList.Count < 1)
            {
                return false;
            }
            ArrayList distances = new ArrayList();
            foreach (IBaseObject iCrease in creaseList)
            {
                BaseRoofCrease crease = (BaseRoofCrease)iCrease;
                crease.CreaseProperties.Data.DoubleRoofCreaseReference = null;
                if (crease.CreaseProperties.Data.WithDoubleRoof)
                {
                    CyRoofLayerDistance distance = new CyRoofLayerDistance();
                    // The layer offset is the negated sum of distance and height: 0.05 and 0.10
                    // give -0.15.
                    distance.distance = -crease.CreaseProperties.Data.DoubleRoofDistance - crease.CreaseProperties.Data.DoubleRoofHeight;
                    distance.creaseReference = crease.CreaseProperties.Data.CreaseReference;
                    distances.Add(distance);
                }
            }
            if (distances.Count < 1)
            {
                return false;
            }
            CyRoofLayerProperties layerProps = new CyRoofLayerProperties();
            roofDoubleLayer = CyRoofStyle.CreateLayer(Roof, distances, layerProps);
            // Each crease of the new layer is written back into the crease data it came from, and
            // double-crease elements then take their parent crease's link.
            for (int i = 0; i < roofDoubleLayer.GetSectionCount(); i++)
            {
                CyRoofSection section = roofDoubleLayer.GetSection(i);
                for (int k = 0; k < section.GetCreaseCount(); k++)
                {
                    CyRoofCreaseBase creaseBase = section.GetCrease(k);
                    Crease creaseData = creaseBase.CreaseDataReference as Crease;
                    if (creaseData != null)
                    {
                        creaseData.DoubleRoofCreaseReference = creaseBase;
                    }
                }
            }
            foreach (IBaseObject iDoubleCrease in FindChildren(typeof(BaseRoofDoubleCrease), true))
            {
                BaseRoofDoubleCrease doubleCrease = (BaseRoofDoubleCrease)iDoubleCrease;
                BaseRoofCrease parentCrease = doubleCrease.Parent as BaseRoofCrease;
                if (parentCrease != null)
                {
                    doubleCrease.CreaseProperties.Data.CreaseReference = parentCrease.CreaseProperties.Data.DoubleRoofCreaseReference;
                }
            }
            // The bottom layer is built from double-roof and verge creases at zero projection. Its
            // creases are written back as the bottom link.
            ArrayList bottomDistances = new ArrayList();
            foreach (IBaseObject iCrease in creaseList)
            {
                BaseRoofCrease crease = (BaseRoofCrease)iCrease;
                if (crease.CreaseProperties.Data.WithDoubleRoof || crease.CreaseProperties.Data.IsVerge)
                {
                    CyRoofLayerDistance distance = new CyRoofLayerDistance();
                    distance.projectionZero = true;
                    distance.creaseReference = crease.CreaseProperties.Data.CreaseReference;
                    bottomDistances.Add(distance);
                }
            }
            roofDoubleLayerBottom = CyRoofStyle.CreateLayer(Roof, bottomDistances, layerProps);
            if (roofDoubleLayerBottom != null)
            {
                for (int i = 0; i < roofDoubleLayerBottom.GetSectionCount(); i++)
                {
                    CyRoofSection section = roofDoubleLayerBottom.GetSection(i);
                    for (int k = 0; k < section.GetCreaseCount(); k++)
                    {
                        CyRoofCreaseBase creaseBase = section.GetCrease(k);
                        Crease creaseData = creaseBase.CreaseDataReference as Crease;
                        if (creaseData != null)
                        {
                            creaseData.DoubleRoofCreaseReferenceBottom = creaseBase;
                        }
                    }
                }
            }
            return roofDoubleLayer != null;
        }

        private ArrayList CreateCladdingLayerDistances(double claddingThickness, bool withSheetProfile)
        {
            // One layer offset per crease. Creases with no hall purlins and a zero cladding
            // thickness get no entry.
            BaseObjectCollList creaseList = FindChildren(typeof(BaseRoofCrease), true);
            ArrayList distances = new ArrayList();
            foreach (IBaseObject iCrease in creaseList)
            {
                BaseRoofCrease crease = (BaseRoofCrease)iCrease;
                CyRoofLayerDistance distance = null;
                HallPurlins hallPurlins = crease.CreaseProperties.Data.HallPurlins;
                if (hallPurlins != null && hallPurlins.CreateHallPurlin)
                {
                    distance = new CyRoofLayerDistance();
                    int purlinType = hallPurlins.TypVarValue;
                    // With hall purlins, type value 2 offsets by -(distance + thickness), and any
                    // other by -(height + distance + thickness). Height 0.20, distance 0.03 and
                    // thickness 0.02 give -0.25, or -0.05 for type 2.
                    if (purlinType == 2)
                    {
                        distance.distance = -hallPurlins.RoofDistance - claddingThickness;
                    }
                    else
                    {
                        distance.distance = -hallPurlins.PurlinHeight - hallPurlins.RoofDistance - claddingThickness;
                    }
                    distance.creaseReference = crease.CreaseProperties.Data.CreaseReference;
                }
                else if (Math.Abs(claddingThickness) > 0.0001)
                {
                    distance = new CyRoofLayerDistance();
                    distance.distance = -claddingThickness;
                    BaseDormerShape dormer = crease.FindParent(typeof(BaseDormerShape)) as BaseDormerShape;
                    if (dormer != null)
                    {
                        distance.distance = -dormer.RoofProps.DefaultCrease.RoofCladdingThickness;
                    }
                    distance.creaseReference = crease.CreaseProperties.Data.CreaseReference;
                }
                if (distance != null)
                {
                    if (withSheetProfile)
                    {
                        ISheetProfileData profileData = crease.CreaseProperties.Data.CurrentSheetProfileData;
                        if (profileData != null)
                        {
                            // With a sheet profile, the offset becomes deeper by ledge height
                            // minus thickness: -0.02 with a ledge of 0.035 becomes -0.035.
                            distance.distance -= profileData.LedgeHeight - claddingThickness;
                        }
                    }
                    distances.Add(distance);
                }
            }
            return distances;
        }

        protected override bool ComputeLayers()
        {
            try
            {
                // The bottom layer uses zero thickness and no profiles, so only hall purlin
                // creases add to it. The top layer then uses the full cladding thickness and
                // profiles.
                ComputeRoofCladdingBottom();
                double claddingThickness = RoofProps.CladdingProps.CladdingThickness;
                ArrayList distances = CreateCladdingLayerDistances(claddingThickness, true);
                CyRoofLayerProperties layerProps = new CyRoofLayerProperties();
                RoofCladdingTop = CyRoofStyle.CreateLayer(Roof, distances, layerProps);
                return true;
            }
            catch
            {
                return false;
            }
        }

        protected override void ComputeRoofCladdingBottom()
        {
            ArrayList distances = CreateCladdingLayerDistances(0.0, false);
            CyRoofLayerProperties layerProps = new CyRoofLayerProperties();
            RoofCladdingBottom = CyRoofStyle.CreateLayer(Roof, distances, layerProps);
        }

        public override bool RebuildSurfaces(bool allLayers)
        {
            try
            {
                // Materials, layers and solids are reset before the sections are copied into Roof.
                // The buffer, double layers and cladding layers are redone only after ComputeRoof
                // succeeds.
                InitMaterials();
                InitRoofLayers();
                InitRoofSolids();
                RoofsectionsSetParent();
                CopyValuesTo(Roof);
                if (ComputeRoof())
                {
                    ShapeProps.ClearBuffer();
                    ComputeDoubleRoofLayers();
                    if (allLayers)
                    {
                        return ComputeLayers();
                    }
                    return true;
                }
                return false;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        public override void RemoveChildElement(IAECElement childElement, bool undoRedo)
        {
            // An element whose parent is another element is removed through that parent, so nested
            // children can be removed via the roof.
            if (childElement.Parent != null && childElement.Parent != this)
            {
                childElement.Parent.RemoveChildElement(childElement, undoRedo);
                return;
            }
            base.RemoveChildElement(childElement, undoRedo);
        }

        protected override void SetOppositeSections()
        {
            // The edge infos (types, neighbours, active sides) of the just computed surfaces are
            // what the opposite sections and the timber structure are found by.
            CalcRoofEdgeInfos();
            // All opposite links are cleared before any is set. When several surfaces find a
            // neighbour, the last one found decides.
            BaseObjectCollList sectionList = FindChildren(typeof(BaseRoofSection), false);
            foreach (IBaseObject iSection in sectionList)
            {
                ((BaseRoofSection)iSection).SectionProperties.Data.OppositeSection = null;
            }
            foreach (IBaseObject iSection in sectionList)
            {
                BaseRoofSection section = (BaseRoofSection)iSection;
                Section sectionData = section.SectionProperties.Data;
                foreach (IBaseObject iCrease in section.FindChildren(typeof(BaseRoofCrease), false))
                {
                    foreach (Poly3 poly in ((BaseRoofCrease)iCrease).CreaseProperties.Data.GetSurfaces())
                    {
                        CyRoofSurface surface = poly as CyRoofSurface;
                        if (surface != null)
                        {
                            // The neighbour across this surface edge determines the opposite: the
                            // neighbour's crease gives its parent section.
                            CyRoofEdge edge = surface.FindEdge(2);
                            if (edge != null && edge.Info.NeighbourSurface != null)
                            {
                                CyRoofCreaseBase neighbourCrease = edge.Info.NeighbourSurface.Crease;
                                if (neighbourCrease != null)
                                {
                                    RoofCrease creaseData = neighbourCrease.CreaseDataReference as RoofCrease;
                                    if (creaseData != null)
                                    {
                                        sectionData.OppositeSection = creaseData.ParentSection;
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        protected override bool CreateSolids()
        {
            // Builds nothing here. ConstructSolidGeometryEx calls the base CreateSolids directly
            // when both cladding layers exist.
            return true;
        }

        private void PlaceRoofWindows()
        {
            try
            {
                // Direct window children only. Without any, nothing is cleared or placed.
                BaseObjectCollList windowList = FindChildren(typeof(BaseRoofWindow), false);
                if (windowList.Count < 1)
                {
                    return;
                }
                BaseObjectCollList creaseList = FindChildren(typeof(BaseRoofCrease), true);
                ShapeProps.ClearBuffer();
                foreach (IBaseObject iWindow in windowList)
                {
                    BaseRoofWindow window = (BaseRoofWindow)iWindow;
                    Crease creaseData = window.ParentRoofCrease as Crease;
                    if (creaseData != null)
                    {
                        // The window's crease data GUID is looked up among all current creases,
                        // and the window is rebound to that crease's data before placing. A window
                        // whose crease is gone stays unplaced.
                        BaseRoofCrease crease = creaseList[creaseData.BaseObjectReference] as BaseRoofCrease;
                        if (crease != null)
                        {
                            window.SetParentRoofCrease(crease.CreaseProperties.Data);
                            window.OnParentChanged();
                            crease.CreaseProperties.Data.PlaceRoofWindow(window);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        private void PlaceRoofPanels()
        {
            try
            {
                bool panelFound = false;
                foreach (IAECElement child in Children)
                {
                    BaseRoofPanel panel = child as BaseRoofPanel;
                    if (panel != null)
                    {
                        panelFound = true;
                        panel.OnParentChanged();
                        Crease creaseData = panel.ParentRoofCrease as Crease;
                        if (creaseData != null)
                        {
                            creaseData.PlaceRoofPanel(panel);
                        }
                    }
                }
                // Purlins are replaced only when at least one panel exists and the roof is a
                // BaseRoofShapeEx.
                if (panelFound)
                {
                    (this as BaseRoofShapeEx)?.ReplacePurlins();
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        private void NotifyParentRebuilt()
        {
            try
            {
                // Direct children that are roof elements are told the rebuild is done.
                foreach (IAECElement child in Children)
                {
                    IRoofElement roofElement = child as IRoofElement;
                    if (roofElement != null)
                    {
                        roofElement.OnParentRebuilt();
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        #endregion roof structure

        #region chimneys

        private void AddChimneyHoles(BaseObjectCollList surfaceList, BaseChimney chimney)
        {
            try
            {
                Poly2 chimneyPoly = BaseRoofSurface.GetChimneyOutline(chimney);
                foreach (IBaseObject iSurface in surfaceList)
                {
                    BaseRoofSurface surface = (BaseRoofSurface)iSurface;
                    // Verge surfaces are skipped. A surface gets a replacement hole when any
                    // chimney outline point lies in its plan outline, so a chimney spanning two
                    // surfaces cuts both.
                    if (!surface.ParentCreaseElement.CreaseProperties.Data.IsVerge &&
                        new Poly2((Poly3)surface.RoofSurface, Util.AxisType.XY).IsAnyPointInside(chimneyPoly))
                    {
                        CyRoofSurface hole = surface.CreateChimneyReplacementHole(chimneyPoly, chimney);
                        if (hole != null)
                        {
                            surface.RoofSurface.AddHole(hole);
                            // Holes are also listed on their section, which
                            // PrepareConstructSolidGeometry clears before the next build.
                            surface.ParentSectionElement.ChimneyHoles.Add(hole);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        private void AddChimneyHoles(BaseObjectCollList surfaceList)
        {
            try
            {
                // Nothing is cut before chimneys have been collected, or when there are none.
                if (roofChimneys == null || roofChimneys.Count < 1)
                {
                    return;
                }
                foreach (IBaseObject iChimney in roofChimneys)
                {
                    BaseChimney chimney = (BaseChimney)iChimney;
                    AddChimneyHoles(surfaceList, chimney);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        private static void AddChimneyIfNew(BaseChimney chimney, BaseObjectCollList chimneyList)
        {
            // Chimneys whose origins lie within 0.1 in XY (squared distance under 0.01) count as
            // one, and the first one kept wins: origins 0.05 apart give 0.0025 and the second is
            // dropped.
            Vector3 origin = chimney.Transformation.Matrix.Origin;
            Vector2 position = new Vector2(origin.x, origin.y);
            foreach (IBaseObject iChimney in chimneyList)
            {
                origin = ((BaseChimney)iChimney).Transformation.Matrix.Origin;
                double dx = position.x - origin.x;
                double dy = position.y - origin.y;
                if (Util.Abs(dx * dx + dy * dy) < 0.01)
                {
                    return;
                }
            }
            chimneyList.Add(chimney);
        }

        internal void CollectChimneys(ref BaseObjectCollList chimneyList)
        {
            try
            {
                // The list is always replaced, and stays empty when there is no current building.
                // Only top-level objects of each foil are scanned.
                chimneyList = new BaseObjectCollList();
                BEnvironment env = AECManager.GetEnvironment(Document);
                if (env.CurrentBuilding != null)
                {
                    foreach (BStory story in env.CurrentBuilding.Stories)
                    {
                        foreach (IBaseObject iFoil in story.Foils.BaseObjectList)
                        {
                            foreach (IBaseObject iObject in ((BFoil)iFoil).BaseObjectList)
                            {
                                BaseObject baseObject = (BaseObject)iObject;
                                if (baseObject is BaseChimney)
                                {
                                    AddChimneyIfNew(baseObject as BaseChimney, chimneyList);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        private void CollectChimneys()
        {
            CollectChimneys(ref roofChimneys);
        }

        #endregion chimneys

        #region construct solid geometry

        internal void InsertTiePieces(RoofStaticalStructure staticalStructure)
        {
            // Tie pieces are inserted only when matching creases exist and their axes could be
            // built. Trimmer joists are added along with them.
            BaseObjectCollList tiePieces = RoofStaticalStructure.GetListOfCreases(this, null);
            RayXYZArray axisList;
            RayXYZArray trimmerAxisList;
            if (tiePieces.Count > 0 && staticalStructure.TiePiecesCreateAxisArray(out axisList, out trimmerAxisList))
            {
                staticalStructure.TiePiecesInsertIntoRoof(axisList, tiePieces, false);
                staticalStructure.TiePiecesInsertTrimmerJoists(trimmerAxisList);
            }
        }

        internal void ConstructSectionGeometry(BaseObjectCollList sectionList, RoofStaticalStructure staticalStructure)
        {
            // Sections are built before their dormers. Rafters are cut afterwards, on each crease
            // and on its double crease, when a statical structure is given.
            foreach (IBaseObject iSection in sectionList)
            {
                BaseRoofSection section = (BaseRoofSection)iSection;
                section.ConstructSolidGeometry();
                foreach (IBaseObject iDormer in section.FindChildren(typeof(BaseDormerShape), false))
                {
                    ((BaseDormerShape)iDormer).ConstructSolidGeometry();
                }
            }
            if (staticalStructure != null)
            {
                foreach (IBaseObject iCrease in FindChildren(typeof(BaseRoofCrease), true))
                {
                    BaseRoofCrease crease = (BaseRoofCrease)iCrease;
                    staticalStructure.CutRafters(crease);
                    BaseRoofDoubleCrease doubleCrease = crease.DoubleRoofCrease;
                    if (doubleCrease != null)
                    {
                        staticalStructure.CutRafters(doubleCrease);
                    }
                }
            }
        }

        private void ResetSurfaces(BaseObjectCollList surfaceList)
        {
            // Replacement holes from the previous build are removed before new chimney holes are
            // added.
            foreach (IBaseObject iSurface in surfaceList)
            {
                ((BaseRoofSurface)iSurface).RemoveReplacementHoles();
            }
        }

        private void UpdateNodeMaterial(AECNcNodeElement node)
        {
            try
            {
                if (node == null)
                {
                    return;
                }
                NcAttribute attribute = null;
                // Components with a manually set material are left alone. Beam types not listed
                // keep their material.
                if (!node.IsManuel(ComponentManuelFlags.material))
                {
                    int materialIndex = -1;
                    switch (node.BeamDrawingType)
                    {
                        case eBeamDrawingType.eBeamAngleValley:
                        case eBeamDrawingType.eBeamRafter:
                        case eBeamDrawingType.eBeamTiePiece:
                        case eBeamDrawingType.eBeamTrimmerJoint:
                        case eBeamDrawingType.eBeamValleyBoard:
                            materialIndex = 7;
                            break;
                        case eBeamDrawingType.eBeamPurlin:
                            // Purlins choose by their Purlin attribute value. Without the
                            // attribute, the same entry as the default case is used.
                            attribute = node.Bough.Attributes.Find("Purlin");
                            if (attribute == null)
                            {
                                materialIndex = 0;
                            }
                            else
                            {
                                switch (attribute.mVal)
                                {
                                    case "TypInfPurlin":
                                        materialIndex = 4;
                                        break;
                                    case "TypRidgePurlin":
                                        materialIndex = 8;
                                        break;
                                    default:
                                        materialIndex = 0;
                                        break;
                                }
                            }
                            break;
                    }
                    if (materialIndex < 0)
                    {
                        return;
                    }
                    AECMaterial material = RoofProps.Materials[materialIndex] as AECMaterial;
                    // The material is copied only when the name differs from the node's current
                    // one.
                    if (material != null && material.Name != node.Material.Name)
                    {
                        node.CopyMaterialFrom(material);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        private void UpdateNodeMaterials()
        {
            foreach (IBaseObject iObject in FindChildren(null, true))
            {
                BaseObject baseObject = (BaseObject)iObject;
                UpdateNodeMaterial(baseObject as AECNcNodeElement);
            }
        }

        public void ConstructSolidGeometryEx(bool calcStaticalStructure, bool showProgress)
        {
            // Includes timber details.
            ConstructSolidGeometryEx(calcStaticalStructure, true, showProgress);
        }

        public void SetRestrictGenLevelList()
        {
            NcGenLevelElement genLevel = new NcGenLevelElement(eNcGenLevelType.eNcGenLevelNone);
            // The generation level list is cleared and refilled with three levels, all with a None
            // element. ConstructSolidGeometryEx clears it again in its finally block.
            NcTree.GenLevelListClear();
            NcTree.GenLevelListAdd(200, genLevel);
            NcTree.GenLevelListAdd(210, genLevel);
            NcTree.GenLevelListAdd(400, genLevel);
        }

        public virtual void ConstructSolidGeometryEx(bool calcStaticalStructure, bool calcTimberDetails, bool showProgress)
        {
            try
            {
                int progressMax;
                BaseObjectCollList sectionList;
                PrepareConstructSolidGeometry(calcTimberDetails, showProgress, out progressMax, out sectionList);
                // Free timber work never sets WithRoofStructure. Other roofs set it both with and
                // without statical structure.
                WithRoofStructure = false;
                RoofStaticalStructure staticalStructure = new RoofStaticalStructure(this);
                if (calcStaticalStructure)
                {
                    // Free timber work first removes the generated nodes from the roof surfaces,
                    // then builds sections, cuts rafters and adds tie pieces.
                    if (ShapeProps.IsFreeTimberWork)
                    {
                        staticalStructure.RemoveNodeElementsFromRoofsurface(progressDialog);
                        if (progressDialog != null)
                        {
                            // progressMax holds the crease count from
                            // PrepareConstructSolidGeometry.
                            progressDialog.OverallMaximum = progressMax;
                            progressDialog.OverallText = ResourceHelper.GetString("strRoofStructureProgressRafters");
                        }
                        ConstructSectionGeometry(sectionList, staticalStructure);
                        InsertTiePieces(staticalStructure);
                    }
                    else
                    {
                        if (progressDialog != null)
                        {
                            progressDialog.OverallMaximum = progressMax;
                            progressDialog.OverallText = ResourceHelper.GetString("strRoofStructureProgressRafters");
                        }
                        ConstructSectionGeometry(sectionList, staticalStructure);
                        WithRoofStructure = true;
                    }
                }
                else
                {
                    if (!ShapeProps.IsFreeTimberWork)
                    {
                        WithRoofStructure = true;
                    }
                    // Without statical structure, only the dormers are rebuilt, nested ones
                    // included.
                    foreach (IBaseObject iDormer in FindChildren(typeof(BaseDormerShape), true))
                    {
                        ((BaseDormerShape)iDormer).ConstructSolidGeometry();
                    }
                }
                // Cladding solids are built only when both cladding layers exist.
                if (RoofCladdingTop != null && RoofCladdingBottom != null)
                {
                    base.CreateSolids();
                }
                if (calcStaticalStructure && ShapeProps.IsFreeTimberWork)
                {
                    // CNC joints are placed automatically for free timber work with statical
                    // structure. The event announcing them fires only with timber details.
                    staticalStructure.PlaceCncJointsAutomatic();
                    if (calcTimberDetails)
                    {
                        AECEvents.FireOnInsertBaseObject(this, new AECEventArgs(staticalStructure, eAECEventArgsDescription.eRoofStyleCncJointsAutomatic));
                    }
                }
                AfterConstructSolidGeometry();
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                // The level restriction and the progress dialog end with this call, even when
                // construction fails.
                NcTree.GenLevelListClear();
                if (progressDialog != null)
                {
                    progressDialog.Close();
                    progressDialog = null;
                }
            }
        }

        internal void AfterConstructSolidGeometry()
        {
            // Children are notified of the rebuild before node materials are refreshed.
            NotifyParentRebuilt();
            UpdateNodeMaterials();
        }

        internal void PrepareConstructSolidGeometry(bool calcTimberDetails, bool showProgress, out int progressMax, out BaseObjectCollList sectionList)
        {
            // Restricting generation levels is how calcTimberDetails false takes effect.
            if (!calcTimberDetails)
            {
                SetRestrictGenLevelList();
            }
            tempOutLineConturs = null;
            if (ParentStory != null)
            {
                tempOutLineConturs = ParentStory.GetOutlineContours();
            }
            progressDialog = null;
            progressMax = 0;
            if (showProgress)
            {
                progressDialog = new CyProgressDialog();
                progressDialog.Text = ResourceHelper.GetString("strRoofStructureProgressTitle");
                progressDialog.OverallText = ResourceHelper.GetString("strRoofStructureProgressInitializing");
                progressDialog.ShowBothBars = false;
                progressDialog.Show(Application.MDIWindow);
                BaseObjectCollList creaseList = FindChildren(typeof(BaseRoofCrease), true);
                progressMax = creaseList.Count;
                progressDialog.OverallMaximum = progressMax;
            }
            // Old solids are cleared, then each crease, dormer creases included, drops its buffer,
            // rafters, purlins and its section's chimney holes, and gets new rafters, purlins and
            // cladding. The progress bar advances once per crease.
            ClearSolidGeometry();
            sectionList = FindChildren(typeof(BaseRoofSection), false);
            foreach (IBaseObject iSection in sectionList)
            {
                foreach (IBaseObject iCrease in ((BaseRoofSection)iSection).FindChildren(typeof(BaseRoofCrease), true))
                {
                    BaseRoofCrease crease = (BaseRoofCrease)iCrease;
                    crease.surfaceBuffer = null;
                    crease.ClearRafters();
                    crease.ClearPurlins();
                    crease.ParentSectionElement.ChimneyHoles.Clear();
                    crease.UpdateBaseObject();
                    BaseObjectCollList doubleCreaseList = crease.FindChildren(typeof(BaseRoofDoubleCrease), false);
                    // Only the first double crease of a crease is updated.
                    if (doubleCreaseList.Count > 0)
                    {
                        BaseRoofDoubleCrease doubleCrease = doubleCreaseList[0] as BaseRoofDoubleCrease;
                        if (doubleCrease != null)
                        {
                            doubleCrease.UpdateBaseObject();
                        }
                    }
                    crease.CreateRafters();
                    crease.CreatePurlins();
                    crease.CreateCladding();
                    if (progressDialog != null)
                    {
                        progressDialog.OverallValue++;
                    }
                }
            }
            // Surface holes are reset before windows and panels are placed and chimneys are
            // collected and cut, so each build starts from clean surfaces.
            BaseObjectCollList surfaceList = FindChildren(typeof(BaseRoofSurface), true);
            ResetSurfaces(surfaceList);
            PlaceRoofWindows();
            PlaceRoofPanels();
            CollectChimneys();
            AddChimneyHoles(surfaceList);
        }

        public override void ConstructSolidGeometry()
        {
            // Statical structure and timber details on, no progress dialog.
            ConstructSolidGeometryEx(true, false);
        }

        public RayXYZArray TiePiecesCreateAxisArray(BaseRoofSection roofSection)
        {
            RoofStaticalStructure staticalStructure = new RoofStaticalStructure(this);
            RayXYZArray axisList;
            RayXYZArray trimmerAxisList;
            // Returns only the tie piece axes.
            staticalStructure.TiePiecesCreateAxisArray(roofSection, out axisList, out trimmerAxisList);
            return axisList;
        }

        public BaseObjectCollList TiePiecesInsertIntoRoof(RayXYZArray axisList)
        {
            return TiePiecesInsertIntoRoof(null, axisList);
        }

        public BaseObjectCollList TiePiecesInsertIntoRoof(BaseRoofSection rSection, RayXYZArray axisList)
        {
            RoofStaticalStructure staticalStructure = new RoofStaticalStructure(this);
            return staticalStructure.TiePiecesInsertIntoRoof(rSection, axisList);
        }

        public override bool Rebuild()
        {
            // Always false. Rebuilding runs through RebuildTree and RebuildSurfaces.
            return false;
        }

        internal static void SetSectionParents(AECRoofElement roof)
        {
            foreach (IBaseObject iSection in roof.FindChildren(typeof(BaseRoofSection), false))
            {
                BaseRoofSection section = (BaseRoofSection)iSection;
                Section sectionData = section.SectionProperties.Data;
                // Each section's crease list is rebuilt from its crease children in order. A
                // section without creases gets one new default crease, so the list is never empty.
                sectionData.RoofCreases.Clear();
                foreach (IBaseObject iCrease in section.FindChildren(typeof(BaseRoofCrease), false))
                {
                    BaseRoofCrease crease = (BaseRoofCrease)iCrease;
                    crease.CreaseProperties.Data.ParentSection = sectionData;
                    sectionData.RoofCreases.Add(crease.CreaseProperties.Data);
                }
                if (sectionData.RoofCreases.Count < 1)
                {
                    sectionData.RoofCreases.Add(new Crease(sectionData));
                }
                sectionData.ParentObject = roof;
                sectionData.SetParents();
                // Dormers of the section relink their own sections the same way.
                foreach (IBaseObject iDormer in section.FindChildren(typeof(BaseDormerShape), false))
                {
                    ((BaseDormerShape)iDormer).RoofsectionsSetParent();
                }
            }
        }

        public override void RoofsectionsSetParent()
        {
            try
            {
                RoofShapeProperties props = RoofProps as RoofShapeProperties;
                if (props != null)
                {
                    // The properties buffer is cleared before the sections are relinked.
                    props.ClearBuffer();
                }
                SetSectionParents(this);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        internal static void CopyCladdingData(BaseObjectCollList creaseList, Crease source)
        {
            // Each cladding kind set on source is cloned separately into every crease, so creases
            // never share the instance. Kinds missing on source leave the crease's own value.
            TrapezProfileData trapezCladding = source.TrapezCladding;
            CorrugatedSheetCladdingData corrugatedSheetCladding = source.CorrugatedSheetCladding;
            StandingSeamData standingSeamCladding = source.StandingSeamCladding;
            foreach (IBaseObject iCrease in creaseList)
            {
                BaseRoofCrease crease = (BaseRoofCrease)iCrease;
                if (trapezCladding != null)
                {
                    crease.CreaseProperties.Data.TrapezCladding = trapezCladding.Clone() as TrapezProfileData;
                }
                if (corrugatedSheetCladding != null)
                {
                    crease.CreaseProperties.Data.CorrugatedSheetCladding = corrugatedSheetCladding.Clone() as CorrugatedSheetCladdingData;
                }
                if (standingSeamCladding != null)
                {
                    crease.CreaseProperties.Data.StandingSeamCladding = standingSeamCladding.Clone() as StandingSeamData;
                }
            }
        }

        internal void CopyCladdingData(Crease source)
        {
            if (source == null)
            {
                return;
            }
            // Dormer subtrees are excluded.
            CopyCladdingData(FindChildren(typeof(BaseRoofCrease), true, typeof(BaseDormer)), source);
        }

        public override AECRoofElement NewRoof(RoofStyleBaseProperties props, bool createVisuMats)
        {
            BaseRoofShape newRoof = null;
            if (props != null && !createVisuMats)
            {
                // From existing properties without visualization materials: when their parent is a
                // roof shape with a document, the new roof takes its sections and each section i
                // gets props.RoofSections[i]. Otherwise null is returned.
                BaseRoofShape parentRoof = props.Parent as BaseRoofShape;
                if (parentRoof != null && parentRoof.Document != null)
                {
                    newRoof = new BaseRoofShape(props.Clone() as RoofShapeProperties, createVisuMats);
                    newRoof.Document = parentRoof.Document;
                    newRoof.ReplaceRoof(parentRoof, false);
                    BaseObjectCollList sectionList = newRoof.FindChildren(typeof(BaseRoofSection), false);
                    for (int i = 0; i < sectionList.Count; i++)
                    {
                        BaseRoofSection section = sectionList[i] as BaseRoofSection;
                        if (section != null)
                        {
                            section.ChangeSectionShapeStructure(props.RoofSections[i] as Section);
                        }
                    }
                    // The new roof's section list in its properties is emptied once the sections
                    // live as children.
                    newRoof.RoofProps.RoofSections.Clear();
                }
            }
            else
            {
                // props that are not RoofShapeProperties arrive here as null.
                newRoof = new BaseRoofShape(props as RoofShapeProperties, createVisuMats);
            }
            return newRoof;
        }

        public override bool GetAssignedChimneys(bool newAssign, out List<BaseChimney> chimList, out List<Solid> solidsToClipp)
        {
            // Both lists are created first, so the out values are never null.
            chimList = new List<BaseChimney>();
            solidsToClipp = new List<Solid>();
            try
            {
                // Chimneys are collected again when none are stored yet or a new assignment is
                // asked for.
                if (roofChimneys == null || newAssign)
                {
                    CollectChimneys(ref roofChimneys);
                }
                if (roofChimneys == null)
                {
                    return false;
                }
                if (roofChimneys.Count < 1)
                {
                    return false;
                }
                // chimList receives every collected chimney. True is returned once any chimney
                // overlaps a non-verge surface, together with the stored clip solids when there
                // are any.
                foreach (IBaseObject iChimney in roofChimneys)
                {
                    BaseChimney chimney = (BaseChimney)iChimney;
                    chimList.Add(chimney);
                }
                BaseObjectCollList surfaceList = FindChildren(typeof(BaseRoofSurface), true);
                foreach (IBaseObject iChimney in roofChimneys)
                {
                    Poly2 chimneyPoly = BaseRoofSurface.GetChimneyOutline((BaseChimney)iChimney);
                    foreach (IBaseObject iSurface in surfaceList)
                    {
                        BaseRoofSurface surface = (BaseRoofSurface)iSurface;
                        if (!surface.ParentCreaseElement.CreaseProperties.Data.IsVerge &&
                            new Poly2((Poly3)surface.RoofSurface, Util.AxisType.XY).IsAnyPointInside(chimneyPoly))
                        {
                            if (TempChimneyClippSolidList != null)
                            {
                                solidsToClipp = TempChimneyClippSolidList;
                            }
                            return true;
                        }
                    }
                }
                return false;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
        {
            base.OnBaseObjectNotification(eventArgs);
            // A value change of a chimney that is not a reactive echo updates the roof's bough
            // without undo.
            if (eventArgs.Sender is BaseChimney &&
                eventArgs.Description == BaseObjectEventDescription.Value &&
                !eventArgs.Reactive)
            {
                UpdateBough(this, Document.UndoMode.eDisableUndo);
            }
        }

        private BaseObjectCollList FindDormers(BaseRoof roof, RoofSection section)
        {
            // Direct BaseDormer children of roof that sit on the given section.
            BaseObjectCollList dormerList = new BaseObjectCollList();
            foreach (IBaseObject iDormer in roof.FindChildren(typeof(BaseDormer), false))
            {
                BaseDormer dormer = (BaseDormer)iDormer;
                if (dormer.ParentSection.Equals(section))
                {
                    dormerList.Add(dormer);
                }
            }
            return dormerList;
        }

        private BaseDormerShape CreateDormerShapeFromOldDormer(BaseDormer oldDormer, Section section)
        {
            try
            {
                // The new dormer's properties come from the old dormer's. The old dormer's other
                // properties are added unchanged.
                DormerShapeProperties dormerProps = new DormerShapeProperties(oldDormer.DormerProperties, false);
                BasePropertiesCollList propsList = new BasePropertiesCollList();
                propsList.Add(dormerProps);
                foreach (BaseProperties prop in oldDormer.Properties)
                {
                    AECProperties aecProps = (AECProperties)prop;
                    if (!oldDormer.DormerProperties.Equals(aecProps))
                    {
                        propsList.Add(aecProps);
                    }
                }
                BaseDormerShape dormerShape = new BaseDormerShape(oldDormer.Document, section, false, propsList);
                dormerShape.CreateShapeStructure(dormerProps.RoofSections);
                dormerShape.Document = oldDormer.Document;
                // The old dormer's walls are cloned into the new shape, whose wall layouts are
                // then adopted from them.
                BaseObjectCollList wallList = oldDormer.FindChildren(typeof(BaseWall), false);
                foreach (IBaseObject iWall in wallList)
                {
                    BaseWall wall = (BaseWall)iWall;
                    wall.Document = oldDormer.Document;
                    dormerShape.AddChildElement(wall.Clone() as BaseWall, false);
                }
                wallList = dormerShape.FindChildren(typeof(BaseWall), false);
                dormerShape.AdoptWallLayouts(wallList);
                return dormerShape;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
                return null;
            }
        }

        public void FireBeforeConstructGeometrie()
        {
            try
            {
                // Announces that geometry is about to be built. Errors from handlers are only
                // logged.
                AECEvents.FireOnInsertBaseObject(this, new AECEventArgs(null, eAECEventArgsDescription.eBeforeConstructGeometrie));
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
        }

        #endregion construct solid geometry

        public static BaseRoofShape ConvertIntoShapeStructure(BaseRoof srcRoof, bool convertRafters)
        {
            try
            {
                SolidCollList shapeEleSolid = new SolidCollList();
                // Plain roofs get a new shape roof. Shape roofs already in free timber work return
                // null, other shape roofs are rebuilt as they are.
                BaseRoofShape roofShape = srcRoof as BaseRoofShape;
                if (roofShape == null)
                {
                    // Default properties come from the application, or are created fresh with
                    // default materials. They are cloned, then the source's sizes, default crease,
                    // materials and texture transforms are copied into them.
                    RoofShapeProperties defaultProps = (RoofShapeProperties)Application.BaseProps.FindBaseProperties(
                        typeof(BaseRoofShape), 0);
                    if (defaultProps == null)
                    {
                        defaultProps = new RoofShapeProperties();
                        defaultProps.CreateDefaultMaterials();
                    }
                    RoofShapeProperties shapeProps = defaultProps.Clone() as RoofShapeProperties;
                    shapeProps.SizeHipValleyRafter.CopyValuesFrom(srcRoof.RoofProps.SizeHipValleyRafter);
                    shapeProps.SizeValleyBoard.CopyValuesFrom(srcRoof.RoofProps.SizeValleyBoard);
                    shapeProps.DefaultCrease.CopyValuesFrom(srcRoof.RoofProps.DefaultCrease);
                    shapeProps.Materials.CopyValuesFrom(srcRoof.RoofProps.Materials);
                    shapeProps.TextureTransformList.CopyValuesFrom(srcRoof.RoofProps.TextureTransformList);

                    roofShape = new BaseRoofShape(srcRoof.Document, srcRoof.ParentStory, shapeProps);
                    roofShape.Document = srcRoof.Document;

                    // Solids of the old roof and of its converted dormers are kept, because their
                    // rafter axes are reused below.
                    shapeEleSolid.AddRange(srcRoof.Solids);
                    
                    foreach (RoofSection secProp in srcRoof.RoofProps.RoofSections)
                    {
                        BaseRoofSection roofSec = new BaseRoofSection(srcRoof.Document, secProp, shapeProps);
                        roofShape.AddChildElement(roofSec, false);
                        roofSec.ChangeSectionShapeStructure(roofSec.SectionProperties.Data);
                        foreach (IBaseObject iDormer in roofShape.FindDormers(srcRoof, secProp))
                        {
                            BaseDormer dormerOld = (BaseDormer)iDormer;
                            BaseDormerShape dormerShape = roofShape.CreateDormerShapeFromOldDormer(dormerOld, roofSec.SectionProperties.Data);
                            if (dormerShape != null)
                            {
                                shapeEleSolid.AddRange(dormerOld.Solids);
                                roofSec.AddChildElement(dormerShape, false);
                            }
                        }                                                
                    }
                    // When the new surfaces cannot be computed, conversion fails with null.
                    if (!roofShape.RebuildSurfaces(true))
                    {
                        return null;
                    }                    
                    BaseObjectCollList windoowList = srcRoof.FindChildren(typeof(BaseRoofWindow), false);
                    if (windoowList.Count > 0)
                    {
                        foreach (IBaseObject iWindow in windoowList)
                        {
                            BaseRoofWindow window = (BaseRoofWindow)iWindow;
                            // The source's windows are added to the new roof.
                            roofShape.AddChildElement(window, false);
                        }
                    }

                }
                else
                {
                    if (roofShape.ShapeProps.IsFreeTimberWork == true)
                    {
                        // It has already been converted
                        return null;
                    }
                    shapeEleSolid.AddRange(srcRoof.Solids);
                }


                roofShape.FireBeforeConstructGeometrie();

                if (roofShape.ShapeProps.IsFreeTimberWork == true)
                {
                    roofShape.ConstructSolidGeometryEx(true, true);
                    RoofStaticalStructure roofStatic = new RoofStaticalStructure(roofShape);
                    Vector3 vec = new Vector3(1.0, 0, 0);

                    RayXYZArray axisList = new RayXYZArray();
                    // Each kept solid tagged as a rafter gives an axis from its matrix origin
                    // along the matrix's x direction.
                    foreach (Solid sol in shapeEleSolid)
                    {
                        SolidObj obj = sol.Tag as SolidObj;
                        if (obj != null && obj.mNcRef != null && obj.mMatrix != null)
                        {
                            if (obj.mNcRef.Typ == Torvolio.CyNcStruct.NcNodeTypes.AxisTyp.Timber.eRAFTER)
                            {
                                axisList.Add(new RayXYZ(false, obj.mMatrix.Origin, obj.mMatrix.MultNormalNotNormalize(vec)));
                            }
                        }
                    }
                    // With convertRafters, the generated rafters are replaced by rafters along the
                    // old axes, and tie pieces and trimmer joists are added.
                    if (convertRafters)
                    {
                        roofStatic.LocateEssentialSectionArea();
                        roofStatic.RemoveNodeElementsFromRoofsurface(null);
                        foreach (IBaseObject iCrease in roofShape.FindChildren(typeof(BaseRoofCrease), true))
                        {
                            BaseRoofCrease crease = (BaseRoofCrease)iCrease;
                            roofStatic.BuildRafters(crease, axisList);
                        }
                        RayXYZArray axisListCreated;
                        RayXYZArray trimmerAxisList;
                        if (roofStatic.TiePiecesCreateAxisArray(out axisListCreated, out trimmerAxisList))
                        {
                            roofStatic.TiePiecesInsertIntoRoof(axisListCreated);
                            roofStatic.TiePiecesInsertTrimmerJoists(trimmerAxisList);
                        }

                    }
                }
                else
                {
                    roofShape.ConstructSolidGeometryEx(true, true);
                }
                return roofShape;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
                return null;
            }
        }

        public static BaseObjectCollList FindParentlessElements(BFoil foil)
        {
            try
            {
                // Without a foil, an empty list is returned.
                if (foil == null)
                {
                    return new BaseObjectCollList();
                }
                Type[] types = new Type[]
                {
                    typeof(BaseBeamArea),typeof(BeamAngleValley), typeof(BeamPurlin), typeof(BeamRafter),
                     typeof(BeamDoubleRafter), typeof(BeamValleyBoard), typeof(BeamTrimmerJoint),
                    typeof(BeamTiePiece), typeof(BaseDormerShape), 
                    typeof(CorrugatedSheetElement), typeof(StandingSeamElement), typeof(TrapezoidaleElement)
                };
                BaseObjectCollList removeList = new BaseObjectCollList();
                foreach (IBaseObject iObject in foil.BaseObjectList)
                {
                    BaseObject baseObject = (BaseObject)iObject;
                    AECRoofPartialElement roofPart = baseObject as AECRoofPartialElement;
                    // Any roof partial element without a roof shape above it is listed. Objects of
                    // exactly the listed types are listed too when they have no roof shape above
                    // them, except NC nodes marked as copied.
                    if (roofPart != null && roofPart.FindParent(typeof(BaseRoofShape)) == null)
                    {
                        removeList.Add(baseObject);
                    }
                    Type objType = baseObject.GetType();
                    foreach (Type searchType in types)
                    {
                        if (objType == searchType)
                        {
                            AECElement ele = baseObject as AECElement;
                            if (ele != null && ele.FindParent(typeof(BaseRoofShape)) == null)
                            {
                                AECNcNodeElement node = ele as AECNcNodeElement;
                                if (node == null || node.IsManuel(ComponentManuelFlags.copied) == false)
                                {
                                    removeList.Add(baseObject);
                                }
                            }
                        }
                    }

                }
                return removeList;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
                return new BaseObjectCollList();
            }

        }

        public static void RemoveParentlessElementsFromFoil(Document doc, BFoil foil)
        {
            try
            {
                // Removals are done one by one, each in its own try. 3D redrawing is suspended
                // only when something is to be removed.
                BaseObjectCollList removeList = FindParentlessElements(foil);
                if (removeList.Count > 0)
                {
                    bool weSuppressedIn3D = doc.DisableAllViewMans(ViewManEnableToggleFlags.FlagViewMan3DAllRedrawing);

                    foreach (IBaseObject iBaseObject in removeList)
                    {
                        try
                        {
                            AECElement ele = iBaseObject as AECElement;
                            if (ele != null)
                            {
                                ele.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                            }
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(null, ex);
                        }
                    }

                    if (weSuppressedIn3D) // <-- restore setting
                    {
                        doc.EnableAllViewMans(true);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
        }

        public static void Add_DocumentLoaded_ToConvert(object sender)
        {
            try
            {
                // Only objects of exactly type BaseRoof are queued. The load handler is registered
                // once, when the queue is created.
                if (sender.GetType() == typeof(BaseRoof))
                {
                    if (convertRoofList == null)
                    {
                        convertRoofList = new List<BaseRoof>();
                        Application.DocManager.DocumentLoaded += new DocumentEventHandler(DocManager_DocumentLoaded);
                    }
                    convertRoofList.Add(sender as BaseRoof);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
        }

        static void DocManager_DocumentLoaded(DocumentEventArgs e)
        {
            bool weSuppressedIn3D = false;
            try
            {
                weSuppressedIn3D = e.Document.DisableAllViewMans(ViewManEnableToggleFlags.FlagViewMan3DAllRedrawing);
                if (convertRoofList != null)
                {
                    foreach (BaseRoof oldRoof in convertRoofList)
                    {
                        // Each converted roof takes the old roof's place on the same foil. Roofs
                        // that fail to convert stay as they are.
                        BaseRoofShape roofShape = ConvertIntoShapeStructure(oldRoof, true);
                        if (roofShape != null)
                        {
                            BFoil foil = oldRoof.Foil;
                            roofShape.Document.Remove(oldRoof);
                            roofShape.Document.Insert(roofShape, foil);
                        }
                    }
                    convertRoofList = null;
                    // Removing with a new delegate instance works because delegates compare by
                    // method and target.
                    Application.DocManager.DocumentLoaded -= new DocumentEventHandler(DocManager_DocumentLoaded);
                }
                return;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
            finally
            {
                if (weSuppressedIn3D)
                {
                    e.Document.EnableAllViewMans(true);
                }
            }
        }

        private void Application_DocManager_DocumentLoaded(DocumentEventArgs e)
        {
            bool weSuppressedIn3D = false;
            try
            {
                weSuppressedIn3D = e.Document.DisableAllViewMans(ViewManEnableToggleFlags.FlagViewMan3DAllRedrawing);
                // Removes this roof once loading has finished. The handler unsubscribes itself in
                // the finally block.
                e.Document.Remove(this);

                return;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
            finally
            {
                Application.DocManager.DocumentLoaded -= new DocumentEventHandler(Application_DocManager_DocumentLoaded);
                if (weSuppressedIn3D)
                {
                    e.Document.EnableAllViewMans(true);
                }
            }
        }

        #region properites
        public bool IsDoubleRoof
        {
            get
            {
                // True only after ComputeDoubleRoofLayers has built an upper double layer.
                return roofDoubleLayer != null;
            }
        }

        public override RoofStyleBaseProperties RoofProps
        {
            get
            {
                // The first RoofStyleBaseProperties in objectProps, or null when there is none.
                foreach (BaseProperties data in objectProps)
                {
                    if (data is RoofStyleBaseProperties)
                    {
                        return data as RoofStyleBaseProperties;
                    }
                }
                return null;
            }
        }

        public RoofShapeProperties ShapeProps
        {
            get
            {
                // Null when the roof's properties are not shape properties.
                return RoofProps as RoofShapeProperties;
            }
        }

        public CyRoofStyle RoofDoubleLayerBottom
        {
            get
            {
                return roofDoubleLayerBottom;
            }
        }

        internal CyProgressDialog ProgressDialog
        {
            get
            {
                return progressDialog;
            }
        }


        internal Poly2List TempOutLineConturs
        {
            get
            {
                return tempOutLineConturs;
            }
        }
        #endregion properites


        public override void AfterGroupDissolved()
        {
            BEnvironment env = AECManager.GetEnvironment(Application.ActiveDocument);
            double levelDistZ = 0.0;
            if (env != null)
            {
                levelDistZ = Application.ActiveFoil.WorkingPlane.PlanePoint.z - env.CurrentBuilding.CurrentStory.Level;
            }
            base.AfterGroupDissolved();
            
        }

        
        
        public override void FinalizeGroupDissolving(bool move)
        {
            
            // The base is always called with move set to false.
            base.FinalizeGroupDissolving(false);
            BEnvironment env = AECManager.GetEnvironment(Application.ActiveDocument);
            double levelDistZ = 0.0;
            if (env != null)
            {
                // The height difference is the active foil's working plane height minus the
                // current story level: 3.2 and 3.0 give 0.2.
                levelDistZ = Application.ActiveFoil.WorkingPlane.PlanePoint.z - env.CurrentBuilding.CurrentStory.Level;
            }
            // When the difference is not near zero, every purlin support height and crease height,
            // in the default section and in all sections, rises by it, and the dormers of the
            // buffer roof, or else of the parent roof, are displaced too.
            if (!Util.NearZero(levelDistZ,0.0001))
            {
                RoofProps.DefaultSection.InferiorPurlin.SuppHeight += levelDistZ;
                foreach (RoofCrease crease in RoofProps.DefaultSection.RoofCreases)
                {
                    crease.Height += levelDistZ;
                }

                foreach (RoofSection sec in RoofProps.RoofSections)
                {
                    sec.InferiorPurlin.SuppHeight += levelDistZ;
                    foreach (RoofCrease crease in sec.RoofCreases)
                    {
                        crease.Height += levelDistZ;
                    }
                }

                RoofShapeProperties prop = RoofProps as RoofShapeProperties;
                BaseRoof roof = null;
                if (prop != null && prop.TheRoofBuffer != null)
                {
                    roof = prop.TheRoofBuffer;
                }
                else 
                {
                    roof = RoofProps.Parent as BaseRoof; 
                }
                if (roof != null)
                {
                    foreach (IBaseObject iDor in roof.FindChildren(typeof(BaseDormerShape), true))
                    {
                        DormerBaseProperties data = ((BaseDormerShape)iDor).DormerProperties;
                        if (data != null)
                        {
                            data.OnDisplaceRoof(levelDistZ);
                        }
                    }
                }
            }
        }

        public override void AfterGroupsElementDocInserted()
        {
            // 3D redrawing is suspended for the whole call and enabled again at the end, even
            // after an error.
            this.Document.DisableAllViewMans(ViewManEnableToggleFlags.FlagViewMan3DAllRedrawing);
            // we need this for transforming nc elements
            try
            {
                if (Foil != null )
                {
                    
                    if (IsTreeElement || IsPartOfTree)
                    {
                        // A tree root undoes the saved group transform with its inverse and
                        // applies the current group matrix, so the roof moves from where the group
                        // was saved to where it is now.
                        AECElement root = GetRoot() as AECElement;
                        if (this == root)
                        {
                            Transform(parentGroup.SavedGroup.Transformation.Inverse(), false);
                            Vector3 translation = new Vector3();
                            Vector3 HKScale = new Vector3();
                            Vector3 rotation = new Vector3();
                            Vector3 scale = new Vector3();
                            Matrix4.Decompose(parentGroup.Transformation.Matrix, translation, HKScale, rotation, scale);
                            {
                                Transform(parentGroup.Transformation.Matrix, false);
                                GetUpdateData(TreeMutationReason.REQUEST_FROM_BEAM);
                            }
                            
                        }
                        else 
                        {
                            // A tree member that is not the root only updates its bough without
                            // undo.
                            this.UpdateBough(this, Document.UndoMode.eDisableUndo);
                        }
                    }
                }
            }
            catch
            {
            }
            this.Document.EnableAllViewMans(true);
        }

    }
}
