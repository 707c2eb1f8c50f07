/*
 * Represents a dormer that is built from child roof sections, and keeps those sections, their
 * creases, roof windows, roof panels and side walls in step with the roof that holds it.
 * PreparePageDialog turns the template sections held in the dormer properties into child
 * BaseRoofSection elements. SetSectionCoordinates then moves their reference edges into the frame
 * of the parent section. ConstructSolidGeometry rebuilds the solids, places windows and panels on
 * their creases, and removes, creates and realigns walls. The InsertIntoRoof overloads,
 * DocumentInsert and CopyValuesToCyRoof connect the dormer to its enclosing BaseRoofShape,
 * matching sections by their object GUIDs. After section data changes, most paths clear the
 * DormerShapeProperties buffer. PreparePageDialog stores a roof snapshot in undoRoofShape, and
 * InitializeUpdateUndo later reads it.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using FenviVan.MelvaTix.Elements;
using FenviVan.MelvaTix.Elements.Common;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using static Torvolio.CyCore.Document;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.CySolid;
using Torvolio.PrilaZo;

namespace FenviVan.MelvaTix.Elements.Roof
{
    [Serializable]
    public class BaseDormerShape : BaseDormer, IAECTreeElement, IDifferentPasteable
    {
        /// <summary>
        /// Snapshot of the enclosing roof shape, taken by PreparePageDialog only when there are no
        /// template sections. When it is set, InitializeUpdateUndo records this snapshot instead of
        /// doing the base undo setup.
        /// </summary>
        private BaseRoofShape undoRoofShape;

        /// <summary>
        /// Raised by GetMutationTool for resize or move edits. The subscriber supplies the tool
        /// through the out event args.
        /// </summary>
        public static event DormerObjectEventHandler DormerMove;

        /// <summary>
        /// Creates the dormer under the given section and draws it two priority steps above walls,
        /// so it appears over them.
        /// </summary>
        public BaseDormerShape(Document doc, RoofSection parent, bool cursoring, IList propsList)
            : base(doc, parent, cursoring, propsList)
        {
            drawingPriority = AECManager.wallDrawingPriority + 2;
            ParentSection = parent;
        }

        public BaseDormerShape(BaseDormerShape source)
            : base(source)
        {
        }

        protected BaseDormerShape(SerializationInfo a, StreamingContext b)
            : base(a, b)
        {
        }

        public BaseDormerShape(DormerShapeProperties dormerProps)
            : base(dormerProps)
        {
        }

        /// <summary>
        /// Gives the copy a fresh GUID so it is a separate element. CloneUndo below assigns none,
        /// because the undo copy must stand for this same object.
        /// </summary>
        public override object Clone()
        {
            return new BaseDormerShape(this) { objectGuid = Guid.NewGuid() };
        }

        /// <summary>
        /// When PreparePageDialog took a roof snapshot, the update undo entry records the whole
        /// roof shape under this element's type name, and the base setup is skipped. With a
        /// snapshot but no document or undo manager, nothing is recorded.
        /// </summary>
        protected override void InitializeUpdateUndo()
        {
            if (undoRoofShape != null)
            {
                if (objectDocument != null && objectDocument.DocUndoManager != null)
                {
                    var text = GetTypeName(TypeNameCase.Undefined);
                    objectDocument.DocUndoManager.OpenEntry(UndoManager.UndoType.Update, text);
                    objectDocument.DocUndoManager.AddElement(undoRoofShape);
                    return;
                }
            }
            else
            {
                base.InitializeUpdateUndo();
            }
        }

        public override object CloneUndo()
        {
            return new BaseDormerShape(this);
        }

        /// <summary>
        /// Rebuilds the child section structure before the dialog pages are prepared. The roof
        /// snapshot is reset on each call, so a stale one from an earlier dialog is never used for
        /// undo.
        /// </summary>
        public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            if (args == null)
            {
                return null;
            }
            undoRoofShape = null;
            if (DormerProperties.TemplateRoofSections != null && DormerProperties.TemplateRoofSections.Count > 0)
            {
                CreateShapeStructure();
            }
            else
            {
                // Without template sections, the enclosing roof is cloned before
                // CreateShapeStructure runs, so the snapshot holds the state from before any
                // change. CreateShapeStructure is still called and logs any exception from the
                // empty or missing list.
                var baseRoofShape = FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                if (baseRoofShape != null)
                {
                    undoRoofShape = baseRoofShape.CloneUndo() as BaseRoofShape;
                }
                CreateShapeStructure();
            }
            return base.PreparePageDialog(args);
        }

        /// <summary>
        /// In a top view, the dormer is drawn either by RoofReplacementDraw, when AEC view
        /// properties can be found, or as raw surface outlines. In a section view, it is drawn from
        /// its solids. Any exception is logged and the drawing is left incomplete.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            try
            {
                if (viewMan != null)
                {
                    if (viewMan is ViewManTopView)
                    {
                        ViewMap2D viewMap2D = null;
                        // Takes the first non-null view map. If none is found, the active view map
                        // of the application supplies the AEC properties.
                        foreach (var viewMap in (ViewMapCollList)viewMan)
                        {
                            var viewMap2D2 = (ViewMap2D)viewMap;
                            if (viewMap2D2 != null)
                            {
                                viewMap2D = viewMap2D2;
                                break;
                            }
                        }
                        ViewAECProperties viewAECProperties;
                        if (viewMap2D != null)
                        {
                            viewAECProperties = viewMap2D.ViewFoil.Properties.GetTypedObject(typeof(ViewAECProperties)) as ViewAECProperties;
                        }
                        else
                        {
                            viewAECProperties = Application.ActiveViewMap.ViewFoil.Properties.GetTypedObject(typeof(ViewAECProperties)) as ViewAECProperties;
                        }
                        if (viewAECProperties != null)
                        {
                            new RoofReplacementDraw(this).Insert2DRep(viewMan, viewAECProperties);
                        }
                        else
                        {
                            // Fallback drawing: draws every roof surface under the dormer as an
                            // outline, along with those holes that have at least three points and
                            // are flagged as coming from a dormer. Holes with fewer points could
                            // not form a polygon.
                            foreach (var baseObject in FindChildren(typeof(BaseRoofSurface), true, typeof(BaseDormer)))
                            {
                                var roofSurface = ((BaseRoofSurface)baseObject).RoofSurface;
                                if (roofSurface != null)
                                {
                                    viewMan.InsertPoly3Ex(this, new Poly3Ex(roofSurface), new LineProperties(), new HatchFillProperties(), V2DObjectBehaviorFlags.VisibleSelectable);
                                    if (roofSurface.Holes != null)
                                    {
                                        foreach (var poly in roofSurface.Holes)
                                        {
                                            if (poly.Points.Count >= 3)
                                            {
                                                var cyRoofSurface = poly as CyRoofSurface;
                                                if (cyRoofSurface != null && cyRoofSurface.IsFromDormer)
                                                {
                                                    viewMan.InsertPoly3Ex(this, new Poly3Ex(poly), new LineProperties(), new HatchFillProperties(), V2DObjectBehaviorFlags.VisibleSelectable);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    // This check is separate from the top-view branch, so a view manager that
                    // matches both types gets both drawings.
                    if (viewMan is ViewManSection)
                    {
                        InsertSolid2DRep(viewMan, new LineProperties(), new HatchFillProperties());
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, MethodBase.GetCurrentMethod().Name, ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Draws in 3D only when solids exist. An empty or null solid list draws nothing.
        /// </summary>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            if (solids != null && solids.Count > 0)
            {
                base.Insert3DRep(viewMan);
            }
        }

        /// <summary>
        /// Returns a tool only when a DormerMove handler is attached and the edit includes Resize
        /// or Location. In every other case it returns null, so the dormer offers no tool of its
        /// own.
        /// </summary>
        public override Tool GetMutationTool(Modifications modification)
        {
            if (DormerMove != null && FlagSet.AnyFlagsSet(modification, Modifications.Resize | Modifications.Location))
            {
                DormerObjectEventArgs dormerObjectEventArgs;
                DormerMove(this, out dormerObjectEventArgs);
                return dormerObjectEventArgs.Tool;
            }
            return null;
        }

        /// <summary>
        /// After the base adds the child, the roof shape helper marks the new element as part of a
        /// section. The base result is passed on unchanged.
        /// </summary>
        public override int AddChildElement(IAECElement childElement, bool undoRedo)
        {
            var result = base.AddChildElement(childElement, undoRedo);
            BaseRoofShape.TreatRoofElementAsSectionPart(childElement, this);
            return result;
        }

        /// <summary>
        /// Allows assigning properties, resizing, moving and deleting. Any edit that contains at
        /// least one of these flags is accepted.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            if (FlagSet.AnyFlagsSet(modification,
                Modifications.AssignProperties | Modifications.Resize | Modifications.Location | Modifications.Delete))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Exceptions from the base update are logged and swallowed, so a failed dormer update does
        /// not abort the caller.
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
            try
            {
                base.UpdateModified(eventArgs);
            }
            catch (Exception ex)
            {
                Logging.Log(null, MethodBase.GetCurrentMethod().Name, ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// After the base restores references, the dormer properties are linked again to the data
        /// of the parent roof section, if the parent is one.
        /// </summary>
        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
            var baseRoofSection = Parent as BaseRoofSection;
            if (baseRoofSection != null)
            {
                DormerProperties.ParentSection = baseRoofSection.SectionProperties.Data;
            }
        }

        /// <summary>
        /// The empty body replaces the base behaviour for this step. Solids are rebuilt through
        /// ConstructSolidGeometry instead.
        /// </summary>
        public override void OnReconstructSolidGeometry()
        {
        }

        /// <summary>
        /// When the roof helper declines to make the roof the tree root, the base delegates are
        /// used. Otherwise, copying sets no delegates, insertion also places the section edges and
        /// registers both delegates, and every other reason registers only the update delegate.
        /// </summary>
        public override void InitDelegates(TreeMutationReason reason)
        {
            if (!BaseRoofShape.InitDelegatesWithRoofAsRoot(true, this, reason))
            {
                base.InitDelegates(reason);
                return;
            }
            if (reason != TreeMutationReason.CopyElement)
            {
                if (reason == TreeMutationReason.Insert)
                {
                    SetSectionCoordinates(FindParent(typeof(BaseRoofSection)) as BaseRoofSection);
                    Tree.SetGetUpdateDataDelegate = this;
                    Tree.SetUpdateDelegates = this;
                    return;
                }
                Tree.SetUpdateDelegates = this;
            }
        }

        /// <summary>
        /// Only a change that comes from a roof panel or a roof window rebuilds the dormer
        /// geometry. Other senders are ignored.
        /// </summary>
        public virtual void RebuildTree(AECElement sender, object data)
        {
            if (sender is BaseRoofPanel || sender is BaseRoofWindow)
            {
                ConstructSolidGeometry();
            }
        }

        /// <summary>
        /// Section edges are placed again before the base update, so the update runs with edges
        /// that match the current parent section and dormer position.
        /// </summary>
        public override void UpdateTree(Document.UndoMode undoMode, object updateData, bool reactive, bool replace, bool sendEvents)
        {
            SetSectionCoordinates(FindParent(typeof(BaseRoofSection)) as BaseRoofSection);
            base.UpdateTree(undoMode, updateData, reactive, replace, sendEvents);
        }

        /// <summary>
        /// The type list and recursive flag are not forwarded: the base always clones the full
        /// subtree. The roof collections are then copied, and wall references are remapped to the
        /// cloned walls.
        /// </summary>
        public override AECElement CloneWithChildren(TypeList types, bool recursive, Type recursiveStop, bool guidsBeOver)
        {
            var baseDormerShape = base.CloneWithChildren(null, true, recursiveStop, guidsBeOver) as BaseDormerShape;
            BaseRoofShape.CopyRoofCollectionRecursive(baseDormerShape, this);
            if (baseDormerShape != null)
            {
                baseDormerShape.CopyWallReferences(this);
            }
            return baseDormerShape;
        }

        /// <summary>
        /// Searches only direct child sections for a matching object GUID. Returns null when none
        /// matches.
        /// </summary>
        public BaseRoofSection FindRoofSection(Guid sectionReference)
        {
            foreach (var baseObject in FindChildren(typeof(BaseRoofSection), false))
            {
                var baseRoofSection = (BaseRoofSection)baseObject;
                if (baseRoofSection.ObjectGuid == sectionReference)
                {
                    return baseRoofSection;
                }
            }
            return null;
        }

        /// <summary>
        /// Index into the direct child sections, in FindChildren order. Out-of-range indices,
        /// negative ones included, return null.
        /// </summary>
        public BaseRoofSection GetRoofSection(int index)
        {
            var baseObjectCollList = FindChildren(typeof(BaseRoofSection), false);
            if (index >= 0 && index < baseObjectCollList.Count)
            {
                return baseObjectCollList[index] as BaseRoofSection;
            }
            return null;
        }

        /// <summary>
        /// Returns the crease data of the first crease whose IsPosInside finds a surface at the
        /// position. The position's z is first set onto that surface's plane, then raised by the
        /// level height. Errors and misses return null.
        /// </summary>
        public override RoofCrease GetRoofCreaseAtPos(Vector3 pos)
        {
            try
            {
                var baseObjectList = FindChildren(typeof(BaseRoofCrease), true, null);
                double levelZ = GetLevelZ();
                foreach (var baseObject in baseObjectList)
                {
                    var baseRoofCrease = (BaseRoofCrease)baseObject;
                    var baseRoofSurface = baseRoofCrease.IsPosInside(pos);
                    if (baseRoofSurface != null)
                    {
                        var plane = ((Poly3)baseRoofSurface.RoofSurface).GetPolygonPlane();
                        // A vertical plane (normal z near zero) has no single height at an x,y, so
                        // z is left as given there, and only the level height is added.
                        if (!Util.NearZero(plane.Normal.z))
                        {
                            pos.z = plane.GetZHeightAt(pos.x, pos.y);
                        }
                        pos.z += levelZ;
                        return baseRoofCrease.CreaseProperties.Data;
                    }
                }
                return null;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        /// <summary>
        /// The shape buffer is cleared before parents are reassigned, so nothing derived from the
        /// old section links survives.
        /// </summary>
        public override void RoofsectionsSetParent()
        {
            try
            {
                var dormerShapeProperties = DormerProperties as DormerShapeProperties;
                if (dormerShapeProperties != null)
                {
                    dormerShapeProperties.ClearBuffer();
                }
                BaseRoofShape.SetSectionParents(this);
            }
            catch (Exception ex)
            {
                Logging.Log(this, MethodBase.GetCurrentMethod().Name, ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// The dormer properties are the DormerShapeProperties object in the property list,
        /// returned as its base type. If it is missing or the lookup throws, the result is null,
        /// and callers must allow for that.
        /// </summary>
        public override DormerBaseProperties DormerProperties
        {
            get
            {
                try
                {
                    return objectProps.GetTypedObject(typeof(DormerShapeProperties)) as DormerBaseProperties;
                }
                catch (Exception ex)
                {
                    Logging.Log(this, MethodBase.GetCurrentMethod().Name, ex, LoggingType.Debug);
                    return null;
                }
            }
        }

        /// <summary>
        /// The same DormerShapeProperties object, seen as roof style properties. Unlike
        /// DormerProperties, exceptions are not caught here.
        /// </summary>
        public override RoofStyleBaseProperties RoofProps
        {
            get
            {
                return objectProps.GetTypedObject(typeof(DormerShapeProperties)) as RoofStyleBaseProperties;
            }
        }

        /// <summary>
        /// Looks up a direct child wall by GUID and returns its layout properties, or null when the
        /// lookup gives no BaseWall.
        /// </summary>
        private BaseLayoutProperties FindWallLayoutProps(Guid guid)
        {
            var baseWall = FindChildren(typeof(BaseWall), false)[guid] as BaseWall;
            if (baseWall != null)
            {
                return baseWall.LayoutProps;
            }
            return null;
        }

        /// <summary>
        /// Uses the base value when there is one, and otherwise the application default wall
        /// properties registered for the front sub-type of BaseDormerShape. The left and right
        /// getters below follow the same two steps.
        /// </summary>
        public override BaseWallProperties FrontWallProps
        {
            get
            {
                var baseWallProps = base.FrontWallProps;
                if (baseWallProps != null)
                {
                    return baseWallProps;
                }
                return (BaseWallProperties)Application.BaseProps.FindBaseProperties(typeof(BaseDormerShape), WallSubType(WallLocation.Front), typeof(BaseWallProperties));
            }
        }

        public override BaseWallProperties LeftWallProps
        {
            get
            {
                var baseWallProps = base.LeftWallProps;
                if (baseWallProps != null)
                {
                    return baseWallProps;
                }
                return (BaseWallProperties)Application.BaseProps.FindBaseProperties(typeof(BaseDormerShape), WallSubType(WallLocation.Left), typeof(BaseWallProperties));
            }
        }

        public override BaseWallProperties RightWallProps
        {
            get
            {
                var baseWallProps = base.RightWallProps;
                if (baseWallProps != null)
                {
                    return baseWallProps;
                }
                return (BaseWallProperties)Application.BaseProps.FindBaseProperties(typeof(BaseDormerShape), WallSubType(WallLocation.Right), typeof(BaseWallProperties));
            }
        }

        /// <summary>
        /// Three-step fallback: the base value, then the layout of the child wall that the front
        /// section references, then the application default layout for the front sub-type. Any
        /// exception, such as from missing dormer properties, yields null.
        /// </summary>
        public override BaseLayoutProperties FrontWallLayoutProps
        {
            get
            {
                try
                {
                    var baseLayoutProps = base.FrontWallLayoutProps;
                    if (baseLayoutProps != null)
                    {
                        return baseLayoutProps;
                    }
                    return FindWallLayoutProps(DormerProperties.SecFront.WallInfo.WallGuid)
                        ?? (BaseLayoutProperties)Application.BaseProps.FindBaseProperties(typeof(BaseDormerShape), WallSubType(WallLocation.Front), typeof(BaseLayoutProperties));
                }
                catch
                {
                    return null;
                }
            }
            set
            {
                base.FrontWallLayoutProps = value;
            }
        }

        /// <summary>
        /// Same fallback as the front layout, but the wall GUID comes from the left section's wall
        /// info.
        /// </summary>
        public override BaseLayoutProperties LeftWallLayoutProps
        {
            get
            {
                try
                {
                    var baseLayoutProps = base.LeftWallLayoutProps;
                    if (baseLayoutProps != null)
                    {
                        return baseLayoutProps;
                    }
                    return FindWallLayoutProps(DormerProperties.SecLeft.WallInfo.WallGuid)
                        ?? (BaseLayoutProperties)Application.BaseProps.FindBaseProperties(typeof(BaseDormerShape), WallSubType(WallLocation.Left), typeof(BaseLayoutProperties));
                }
                catch
                {
                    return null;
                }
            }
            set
            {
                base.LeftWallLayoutProps = value;
            }
        }

        /// <summary>
        /// Same fallback as the front layout, but the wall GUID comes from the right section's wall
        /// info.
        /// </summary>
        public override BaseLayoutProperties RightWallLayoutProps
        {
            get
            {
                try
                {
                    var baseLayoutProps = base.RightWallLayoutProps;
                    if (baseLayoutProps != null)
                    {
                        return baseLayoutProps;
                    }
                    return FindWallLayoutProps(DormerProperties.SecRight.WallInfo.WallGuid)
                        ?? (BaseLayoutProperties)Application.BaseProps.FindBaseProperties(typeof(BaseDormerShape), WallSubType(WallLocation.Right), typeof(BaseLayoutProperties));
                }
                catch
                {
                    return null;
                }
            }
            set
            {
                base.RightWallLayoutProps = value;
            }
        }

        /// <summary>
        /// Wraps each template section in a new BaseRoofSection child, added without undo, and
        /// builds its shape structure. Sections whose reference edge is 0.0001 long or shorter are
        /// skipped as degenerate. The dormer properties are then cleared. A null list throws at the
        /// loop, which is logged, and Clear is not reached.
        /// </summary>
        public void CreateShapeStructure(RoofSectionList sections)
        {
            try
            {
                foreach (var baseSection in sections)
                {
                    if (baseSection.ReferenceEdge.Length > 0.0001)
                    {
                        baseSection.SetParents();
                        var baseRoofSection = new BaseRoofSection(Document, baseSection);
                        AddChildElement(baseRoofSection, false);
                        baseRoofSection.ChangeSectionShapeStructure(baseRoofSection.SectionProperties.Data);
                    }
                }
                DormerProperties.Clear();
            }
            catch (Exception ex)
            {
                Logging.Log(null, MethodBase.GetCurrentMethod().Name, ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Builds the child structure from the template sections held in the dormer properties.
        /// </summary>
        public void CreateShapeStructure()
        {
            try
            {
                CreateShapeStructure(DormerProperties.TemplateRoofSections);
            }
            catch (Exception ex)
            {
                Logging.Log(this, MethodBase.GetCurrentMethod().Name, ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Without child sections (for example while cursoring), the base copies the values
        /// directly. Otherwise the first three sections refresh their data, and each section and
        /// crease stores its own object GUID as BaseObjectReference before the base copy. Other
        /// methods later use that reference to map roof data back to elements.
        /// </summary>
        public override void CopyValuesToCyRoof(CyRoofSection parentSection, CyRoofStyle destination, int dormerIndex)
        {
            var baseObjectCollList = FindChildren(typeof(BaseRoofSection), false);
            if (baseObjectCollList.Count < 1)
            {
                Trace.WriteLine("CopyValuesToCyRoof : Cursoring");
                base.CopyValuesToCyRoof(parentSection, destination, dormerIndex);
                return;
            }
            var dormerShapeProperties = DormerProperties as DormerShapeProperties;
            if (dormerShapeProperties != null)
            {
                try
                {
                    dormerShapeProperties.ClearBuffer();
                    // Visits indices 0 to 2 only. An exception in this loop is logged, and the
                    // base copy below still runs with whatever was filled so far.
                    for (var i = 0; i < 3; i++)
                    {
                        var baseRoofSection = baseObjectCollList[i] as BaseRoofSection;
                        if (baseRoofSection != null)
                        {
                            var data = baseRoofSection.SectionProperties.Data;
                            baseRoofSection.CreateAndFillSectionData(ref data);
                            data.BaseObjectReference = baseRoofSection.ObjectGuid;
                            foreach (var baseObject in baseRoofSection.FindChildren(typeof(BaseRoofCrease), false))
                            {
                                var baseRoofCrease = (BaseRoofCrease)baseObject;
                                baseRoofCrease.CreaseProperties.Data.BaseObjectReference = baseRoofCrease.ObjectGuid;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }
                base.CopyValuesToCyRoof(parentSection, destination, dormerIndex);
                return;
            }
            base.CopyValuesToCyRoof(parentSection, destination, dormerIndex);
        }

        /// <summary>
        /// Resolves roof data back to an element. The section must be an IxreTia.Section whose
        /// parent object is a BaseRoofShape, or null is returned. The section becomes this dormer's
        /// ParentSection even if no element matches its BaseObjectReference.
        /// </summary>
        public override AECElement GetSectionElement(RoofSection parentSection)
        {
            var baseSection = parentSection as IxreTia.Section;
            if (baseSection == null)
            {
                return null;
            }
            var baseRoofShape = baseSection.ParentObject as BaseRoofShape;
            if (baseRoofShape == null)
            {
                return null;
            }
            ParentSection = baseSection;
            return baseRoofShape.FindRoofSection(baseSection.BaseObjectReference);
        }

        /// <summary>
        /// When the dormer is already a direct child of the section, the roof data is recomputed
        /// and the result of ComputeRoof is returned. Otherwise the dormer is added as a child, and
        /// walls are placed on the roof's foil only when the surfaces rebuild.
        /// </summary>
        public override bool InsertIntoRoof(AECElement roofSection)
        {
            try
            {
                var baseRoofSection = roofSection as BaseRoofSection;
                if (baseRoofSection == null)
                {
                    return false;
                }
                var baseRoofShape = baseRoofSection.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                if (baseRoofShape == null)
                {
                    return false;
                }
                // Uses the section the dormer currently hangs under. If there is none,
                // PlaceSectionEdges returns without changing anything.
                SetSectionCoordinates(FindParent(typeof(BaseRoofSection)) as BaseRoofSection);
                if (baseRoofSection.FindChildren(typeof(BaseDormerShape), false).Contains(this))
                {
                    baseRoofShape.CopyValuesTo(baseRoofShape.Roof);
                    return baseRoofShape.Roof.ComputeRoof();
                }
                baseRoofSection.AddChildElement(this, false);
                if (baseRoofShape.RebuildSurfaces(true))
                {
                    PlaceWalls(baseRoofShape.Foil, false);
                    return true;
                }
                return false;
            }
            catch (Exception ex)
            {
                Logging.Log(this, MethodBase.GetCurrentMethod().Name, ex, LoggingType.Debug);
                return false;
            }
        }

        /// <summary>
        /// Same insertion as the overload above, but with view updates held back and an undo entry
        /// for the whole roof shape. Walls are not placed, and the result of RebuildSurfaces is
        /// returned.
        /// </summary>
        public override bool InsertIntoRoof(RoofSection parentSection, bool addChild)
        {
            bool reenable = false;
            try
            {
                // View managers are enabled again in the finally block only when this call reports
                // that it disabled them. An early return or an exception therefore never leaves
                // them disabled.
                reenable = Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
                var baseSection = parentSection as IxreTia.Section;
                if (baseSection == null)
                {
                    return false;
                }
                var baseRoofShape = baseSection.ParentObject as BaseRoofShape;
                if (baseRoofShape == null)
                {
                    return false;
                }
                // The roof shape is recorded before ParentSection or the children change, so undo
                // restores the roof as it was before the dormer went in.
                var treeUndoEntry = new TreeUndoEntry(Document, UndoManager.UndoType.Update, ResourceHelper.GetString("strInsertDormer"));
                treeUndoEntry.AddUndoElement(baseRoofShape);
                treeUndoEntry.CloseEntry();
                ParentSection = baseSection;
                var baseRoofSection = baseRoofShape.FindRoofSection(baseSection.BaseObjectReference);
                if (baseRoofSection == null)
                {
                    return false;
                }
                SetSectionCoordinates(FindParent(typeof(BaseRoofSection)) as BaseRoofSection);
                if (baseRoofSection.FindChildren(typeof(BaseDormerShape), false).Contains(this))
                {
                    baseRoofShape.CopyValuesTo(baseRoofShape.Roof);
                    return baseRoofShape.Roof.ComputeRoof();
                }
                baseRoofSection.AddChildElement(this, false);
                return baseRoofShape.RebuildSurfaces(true);
            }
            catch (Exception ex)
            {
                Logging.Log(this, MethodBase.GetCurrentMethod().Name, ex, LoggingType.Debug);
                return false;
            }
            finally
            {
                if (reenable)
                {
                    Document.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// Needs both a parent section and a roof shape above that section; otherwise nothing
        /// happens. The roof is replaced in the document before walls are placed, so the walls are
        /// placed against the rebuilt roof.
        /// </summary>
        public override void DocumentInsert(Document doc, BFoil foil)
        {
            var baseRoofSection = FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
            if (baseRoofSection == null)
            {
                return;
            }
            var baseRoofShape = baseRoofSection.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
            if (baseRoofShape == null)
            {
                return;
            }
            baseRoofShape.ReplaceRoofInDocument(true, foil);
            PlaceWalls(foil);
        }

        /// <summary>
        /// Always reports success. Failures inside ConstructSolidGeometry are logged there instead.
        /// </summary>
        protected override bool CreateSolids()
        {
            ConstructSolidGeometry();
            return true;
        }

        /// <summary>
        /// Places the reference edges of the first three child sections in the parent section's
        /// frame. The matrix combines an offset by the dormer's local position, a rotation by the
        /// negated angle of the parent's reference edge, and a translation to that edge's start
        /// point. Example: a parent edge from (0,0,0) to (5,0,0), local position (2,1) and width
        /// 1.5 move the first edge to (2,1,0)-(3.5,1,0).
        /// </summary>
        internal void PlaceSectionEdges(BaseRoofSection parentSectionElement, BaseObjectCollList children, DormerBaseProperties shapeProps)
        {
            if (parentSectionElement == null)
            {
                return;
            }
            var reference = parentSectionElement.SectionProperties.Data.ReferenceEdge;
            var a = reference.p2 - reference.p1;
            var matrix = Matrix34.Translation(shapeProps.LocalPosition.x, shapeProps.LocalPosition.y, 0.0) * Matrix34.RotationZ(-Util.Atan2(a.y, a.x)) * Matrix34.Translation(reference.p1.x, reference.p1.y, reference.p1.z);
            // Local edges: the first runs across the dormer width. The second and third are
            // unit-length edges perpendicular to it at its two ends; the second points toward the
            // width line and the third points away from it.
            var array = new[]
            {
                new Line3(0.0, 0.0, 0.0, shapeProps.Width, 0.0, 0.0),
                new Line3(0.0, 1.0, 0.0, 0.0, 0.0, 0.0),
                new Line3(shapeProps.Width, 0.0, 0.0, shapeProps.Width, 1.0, 0.0)
            };
            for (var i = 0; i < 3; i++)
            {
                if (i < children.Count)
                {
                    var baseRoofSection = children[i] as BaseRoofSection;
                    if (baseRoofSection != null)
                    {
                        var data = baseRoofSection.SectionProperties.Data;
                        data.ReferenceEdge.p1 = matrix.MultPoint(array[i].p1);
                        data.ReferenceEdge.p2 = matrix.MultPoint(array[i].p2);
                    }
                }
            }
        }

        /// <summary>
        /// Only DormerShapeProperties carries section coordinates. After the edges are moved, its
        /// buffer is cleared so that derived data is rebuilt from the new edges.
        /// </summary>
        public void SetSectionCoordinates(BaseRoofSection parentSectionElement)
        {
            var dormerShapeProperties = DormerProperties as DormerShapeProperties;
            if (dormerShapeProperties != null)
            {
                var children = FindChildren(typeof(BaseRoofSection), false);
                PlaceSectionEdges(parentSectionElement, children, dormerShapeProperties);
                dormerShapeProperties.ClearBuffer();
            }
        }

        /// <summary>
        /// Full rebuild, in the order the steps depend on: old visuals and solids are dropped,
        /// sections are built with their creases emptied of windows and panels, windows and panels
        /// are placed again, base solids are created, and walls are removed, created and realigned.
        /// Any exception is logged, and the rebuild is left partial.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            try
            {
                if (visualizationObject != null)
                {
                    DisposeVisualizationObject(false);
                }
                ClearSolidGeometry();
                InitRoofSolids();
                InitMaterials();
                var baseObjectCollList = FindChildren(typeof(BaseRoofSection), false);
                // With exactly three sections, the second and third are linked as each other's
                // opposite before they are built. With any other count, no link is made.
                if (baseObjectCollList.Count == 3)
                {
                    var baseRoofSection = baseObjectCollList[1] as BaseRoofSection;
                    var baseRoofSection2 = baseObjectCollList[2] as BaseRoofSection;
                    baseRoofSection.SectionProperties.Data.OppoSection = baseRoofSection2.SectionProperties.Data;
                    baseRoofSection2.SectionProperties.Data.OppoSection = baseRoofSection.SectionProperties.Data;
                }
                foreach (var baseObject in baseObjectCollList)
                {
                    var baseRoofSection3 = (BaseRoofSection)baseObject;
                    foreach (var baseObject2 in baseRoofSection3.FindChildren(typeof(BaseRoofCrease), true))
                    {
                        var baseRoofCrease = (BaseRoofCrease)baseObject2;
                        baseRoofCrease.ClearRoofWindows();
                        baseRoofCrease.ClearRoofPanels();
                    }
                    baseRoofSection3.ConstructSolidGeometry();
                }
                // Roof structure is included only when the enclosing roof shape exists and is not
                // free timber work.
                WithRoofStructure = false;
                var baseRoofShape = FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                if (baseRoofShape != null && !baseRoofShape.ShapeProps.IsFreeTimberWork)
                {
                    WithRoofStructure = true;
                }
                PlaceRoofWindows();
                PlaceRoofPanels();
                // Calls the base implementation directly. Calling this class's CreateSolids would
                // enter ConstructSolidGeometry again.
                base.CreateSolids();
                // Walls whose section no longer asks for a wall are removed first, so
                // CreateMissingWalls and the axis update below only deal with walls that should
                // exist.
                RemoveDetachedWalls();
                CreateMissingWalls();
                var baseObjectCollList2 = FindChildren(typeof(BaseWall), false);
                if (baseObjectCollList2.Count > 0)
                {
                    var backPlane = GetBackPlane();
                    foreach (var baseObject3 in baseObjectCollList2)
                    {
                        var baseWall = (BaseWall)baseObject3;
                        var wallAxis = GetWallAxis(baseWall, backPlane);
                        if (wallAxis != null)
                        {
                            baseWall.CenterLine.CopyValuesFrom(wallAxis);
                        }
                        // Walls set to automatic height take the dormer's maximum height on each
                        // rebuild.
                        if (baseWall.Props.AutoHeight)
                        {
                            baseWall.Height = GetMaxHeight();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, MethodBase.GetCurrentMethod().Name, ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Always returns false. Rebuilding goes through ConstructSolidGeometry instead.
        /// </summary>
        public override bool Rebuild()
        {
            return false;
        }

        /// <summary>
        /// Places each direct child roof window on its parent crease. A window is placed only when
        /// that crease's BaseObjectReference matches a crease somewhere under this dormer, so
        /// windows that point at creases of another shape are skipped.
        /// </summary>
        private void PlaceRoofWindows()
        {
            try
            {
                var baseObjectCollList = FindChildren(typeof(BaseRoofWindow), false);
                if (baseObjectCollList.Count < 1)
                {
                    return;
                }
                var baseObjectCollList2 = FindChildren(typeof(BaseRoofCrease), true);
                var dormerShapeProperties = DormerProperties as DormerShapeProperties;
                if (dormerShapeProperties != null)
                {
                    dormerShapeProperties.ClearBuffer();
                }
                foreach (var baseObject in baseObjectCollList)
                {
                    var baseRoofWindow = (BaseRoofWindow)baseObject;
                    // The window refreshes its parent link before its crease is read, so that
                    // ParentRoofCrease reflects the current tree.
                    baseRoofWindow.OnParentChanged();
                    var creaseData = baseRoofWindow.ParentRoofCrease as IxreTia.Crease;
                    if (creaseData != null && baseObjectCollList2[creaseData.BaseObjectReference] is BaseRoofCrease)
                    {
                        creaseData.PlaceRoofWindow(baseRoofWindow);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Places every direct child roof panel on its parent crease. Unlike windows, panels are
        /// not checked against this dormer's creases.
        /// </summary>
        private void PlaceRoofPanels()
        {
            try
            {
                foreach (var baseObject in Children)
                {
                    var baseRoofPanel = baseObject as BaseRoofPanel;
                    if (baseRoofPanel != null)
                    {
                        baseRoofPanel.OnParentChanged();
                        var creaseData = baseRoofPanel.ParentRoofCrease as IxreTia.Crease;
                        if (creaseData != null)
                        {
                            creaseData.PlaceRoofPanel(baseRoofPanel);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// For the left, right and front sections, in that order, a wall is created when the
        /// section's wall info asks for one and no direct child wall has the recorded GUID.
        /// </summary>
        private void CreateMissingWalls()
        {
            var baseObjectCollList = FindChildren(typeof(BaseWall), false);
            var backPlane = GetBackPlane();
            if (DormerProperties.SecLeft.WallInfo.Create && !baseObjectCollList.OfType<BaseWall>()
                .Any(wall => wall.ObjectGuid == DormerProperties.SecLeft.WallInfo.WallGuid))
            {
                PlaceSingleWall(null, backPlane, WallLocation.Left, false);
            }

            if (DormerProperties.SecRight.WallInfo.Create && !baseObjectCollList.OfType<BaseWall>()
                .Any(wall => wall.ObjectGuid == DormerProperties.SecRight.WallInfo.WallGuid))
            {
                PlaceSingleWall(null, backPlane, WallLocation.Right, false);
            }

            if (DormerProperties.SecFront.WallInfo.Create && !baseObjectCollList.OfType<BaseWall>()
                .Any(wall => wall.ObjectGuid == DormerProperties.SecFront.WallInfo.WallGuid))
            {
                PlaceSingleWall(null, backPlane, WallLocation.Front, false);
            }
        }

        /// <summary>
        /// Collects the child walls that a section references while its wall info no longer asks
        /// for a wall. Removal happens after the scan, so the child list is not changed while it is
        /// being enumerated.
        /// </summary>
        private void RemoveDetachedWalls()
        {
            var baseObjectCollList = FindChildren(typeof(BaseWall), false);
            var baseObjectCollList2 = new BaseObjectCollList();
            if (baseObjectCollList.Count > 0)
            {
                foreach (var baseWall in baseObjectCollList.OfType<BaseWall>())
                {
                    foreach (var section in DormerProperties.RoofSections)
                    {
                        if (section.WallInfo != null && !section.WallInfo.Create && section.WallInfo.WallGuid == baseWall.ObjectGuid)
                        {
                            baseObjectCollList2.Add(baseWall);
                        }
                    }
                }
            }
            foreach (var baseWall in baseObjectCollList2.OfType<BaseWall>())
            {
                RemoveChildElement(baseWall, false);
            }
        }

        /// <summary>
        /// Takes over the layout of existing walls that lie along a section's reference edge. Each
        /// wall's centre line is shifted by half its thickness to one face before the comparison.
        /// For a wall running along +x with thickness 0.3, the origin moves by (0,-0.15,0).
        /// </summary>
        internal void AdoptWallLayouts(BaseObjectCollList walls)
        {
            try
            {
                var baseObjectCollList = FindChildren(typeof(BaseRoofSection), false);
                var num = 0.001;
                foreach (var baseObject in walls)
                {
                    var baseWall = (BaseWall)baseObject;
                    var ray  = new RayXYZ(baseWall.CenterLine, null);
                    var normalized = ray.Dir.Normalized();
                    var b = new Vector3(-normalized.y, normalized.x, 0.0) * (0.5 * baseWall.Thickness);
                    ray.Org -= b;
                    foreach (var baseObject2 in baseObjectCollList)
                    {
                        var baseRoofSection = (BaseRoofSection)baseObject2;
                        var ray2 = new RayXYZ(baseRoofSection.SectionProperties.Data.ReferenceEdge, null);
                        // Only the first section whose edge lies on the shifted wall line, within
                        // a 0.001 tolerance, is used for each wall. The break below stops the
                        // search.
                        if (!RayXYZ.LineAboutLine(ray, ray2, 0.001, ref num)) continue;

                        // The section's wall reference is cleared even when the sub-type below
                        // matches no case. In that case no layout is adopted.
                        baseRoofSection.SectionProperties.Data.WallInfo.WallGuid = Guid.Empty;
                        switch (baseWall.LayoutProps.BaseObjectSubType)
                        {
                            // Sub-types 0/100, 1/101 and 2/102 select the front, left and right
                            // layout. Each pair is handled the same way.
                            case 0:
                            case 100:
                                FrontWallLayoutProps = baseWall.LayoutProps;
                                break;
                            case 1:
                            case 101:
                                LeftWallLayoutProps = baseWall.LayoutProps;
                                break;
                            case 2:
                            case 102:
                                RightWallLayoutProps = baseWall.LayoutProps;
                                break;
                        }
                        break;
                    }
                }
                var dormerShapeProperties = DormerProperties as DormerShapeProperties;
                if (dormerShapeProperties != null)
                {
                    dormerShapeProperties.ClearBuffer();
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, MethodBase.GetCurrentMethod().Name, ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Remaps the three clone sections' wall GUIDs by position. The wall that source section i
        /// references is found in the source wall list, and the clone wall at the same index
        /// replaces it. Example: if source section 1 references the wall at index 2, clone section
        /// 1 gets the GUID of clone wall 2. This relies on the clone keeping the child order.
        /// </summary>
        internal void CopyWallReferences(BaseDormerShape sourceShape)
        {
            var baseObjectCollList = FindChildren(typeof(BaseRoofSection), false);
            var baseObjectCollList2 = sourceShape.FindChildren(typeof(BaseRoofSection), false);
            var baseObjectCollList3 = FindChildren(typeof(BaseWall), false);
            var baseObjectCollList4 = sourceShape.FindChildren(typeof(BaseWall), false);
            for (var i = 0; i < 3; i++)
            {
                // Each index has its own try, so a failure for one section is logged and the
                // remaining sections are still remapped.
                try
                {
                    if (baseObjectCollList2[i] is BaseRoofSection baseRoofSection2 && baseObjectCollList[i] is BaseRoofSection baseRoofSection)
                    {
                        var wallIndex = baseObjectCollList4.IndexOf(baseObjectCollList4[baseRoofSection2.SectionProperties.Data.WallInfo.WallGuid]);
                        if (wallIndex >= 0 && wallIndex < baseObjectCollList3.Count && baseObjectCollList3[wallIndex] is BaseWall baseWall)
                        {
                            baseRoofSection.SectionProperties.Data.WallInfo.WallGuid = baseWall.ObjectGuid;
                        }
                    }
                }
                catch (Exception ex)
                {
                    Logging.Log(null, MethodBase.GetCurrentMethod().Name, ex, LoggingType.Debug);
                }
            }
            if (DormerProperties is DormerShapeProperties dormerShapeProperties)
            {
                dormerShapeProperties.ClearBuffer();
            }
        }

        /// <summary>
        /// Accepts every paste: the given objects are wrapped unchanged in the event args, and true
        /// is returned.
        /// </summary>
        public bool CheckChildren(BaseObjectCollList objects, out PasteObjectEventArgs args)
        {
            args = new PasteObjectEventArgs(objects);
            return true;
        }
    }
}
