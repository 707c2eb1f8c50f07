/*
 * Represents a window placed in an insertion parent such as a wall, and keeps two scene nodes for
 * it. The first is loaded from the object file named in the window properties and fitted to the
 * opening. The second, the binder, is built from generated sill, shutter and fold solids.
 * UpdateWindow is the central path: it corrects the vertical position, reloads the object file and
 * its materials, then either rebuilds the solids or only repositions the nodes, and finally
 * rebuilds the shared visualization material list. Every material id held by the class is an index
 * into that list, so its order (loaded materials, sill, additional elements, loaded shutter
 * materials) must stay stable between rebuilds. GetVisualizationObject lazily groups both nodes
 * under one node that carries the object's GUID.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Description of BaseWindow.
    /// </summary>
    [Serializable]
    public class BaseWindow : BaseOpeningObject
    {
        /// <summary>
        /// Node loaded from the object file. It is kept with LockDispose set, and the code clears
        /// that flag just before it disposes the node itself.
        /// </summary>
        private ISceneNode baseSceneNode = null;
        /// <summary>
        /// Materials extracted from or reassigned to baseSceneNode. UpdateVisuMaterials puts them
        /// at the front of visualizationMaterials, so their positions there start at 0.
        /// </summary>
        private MaterialList loadedMaterials = null;

        /// <summary>
        /// Group node with one child per solid in this.solids, plus the loaded shutter and the fold
        /// when those apply. CreateBinderSceneNode replaces it on each solid construction.
        /// </summary>
        private ISceneNode binderSceneNode = null;

        /// <summary>
        /// Indices into visualizationMaterials for the sill's inside and outside materials. They
        /// stay -1 until UpdateVisuMaterials finds both sill materials, and every use checks the
        /// list range first.
        /// </summary>
        private int insideMatID = -1;
        private int outsideMatID = -1;


        /// <summary>
        /// Takes only the BaseProperties blocks whose object type is exactly BaseWindow with
        /// subtype 0, so blocks of derived or other types in propsList are ignored. A preview
        /// shares the given instances, while a real window clones them so that later edits do not
        /// reach the source list.
        /// </summary>
        public BaseWindow(Document doc, AECElement insertionParent, Transform3D transformation,
            Vector3 referenceNormal, System.Collections.IList propsList, bool previewObject)
            : base(doc, (BaseOpeningElementContour)null, transformation, referenceNormal)
        {
            Type windowType = typeof(BaseWindow);

            foreach (Object o in propsList)
            {
                BaseProperties props = o as BaseProperties;
                if (props != null && props.BaseObjectType == windowType && props.BaseObjectSubType == 0)
                {
                    if (previewObject)
                        this.objectProps.Add(props);
                    else
                        this.objectProps.Add(props.Clone() as BaseProperties);
                }
            }

            // setup sill materials
            Openings.SillProperties sillProps = this.SillProps;
            // A preview only instantiates the sill's visualization materials, while a real window
            // clones or instantiates them so that it owns its own copies.
            if (sillProps != null)
            {
                if (previewObject)
                    sillProps.Materials.InstantiateVisuMaterials(true);
                else
                    sillProps.Materials.CloneOrInstantiateVisuMaterials();
            }

            // setup additional element materials
            Openings.AdditionalElementsProperties aeProps = this.AdditionalElementsProps;
            if (aeProps != null)
            {
                if (previewObject)
                    aeProps.Materials.InstantiateVisuMaterials(true);
                else
                    aeProps.Materials.CloneOrInstantiateVisuMaterials();
                // Maps the additional-element materials into visualizationMaterials now, so that
                // foldMatID and shutterMatID already hold indices when the first UpdateWindow
                // builds the fold and shutter.
                aeProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
                this.foldMatID = aeProps.FoldProps.Material.VisuMaterialIndex;
                this.shutterMatID = aeProps.ShutterMaterial.VisuMaterialIndex;
            }

            // required for update
            this.SetInsertionParent(insertionParent);
            // The insertion parent is set only for the length of OnParentChanged and the first
            // UpdateWindow, so that this build sees the parent; it is reset to null right after.
            this.OnParentChanged();

            // First full build: reloads the object file, constructs the solids and keeps the
            // material-reuse rules of UpdateWindow (rebuildLoadedMaterials is false).
            this.UpdateWindow(true, true, false);

            this.SetInsertionParent(null);

            
            Openings.WindowRepresentationProperties representationProps = this.WindowRepresentationProps;
            // elementSymbol is filled by UpdateWindow from the symbol chunk of the loaded file, so
            // a file that carries a symbol switches the representation to that symbol.
            if (this.elementSymbol != null && representationProps != null)
            {
                // Use this object's symbol, prefer this representation
                representationProps.RepresentationType = OpeningRepresentationType.ObjectSymbol;
            }
        }


        /// <summary>
        /// Copy constructor used by Clone and CloneUndo. Both scene nodes are cloned and tagged
        /// with this object's GUID, the loaded materials are extracted again from the cloned node
        /// instead of being taken from the source list, and the visualization material list is then
        /// rebuilt.
        /// </summary>
        public BaseWindow(BaseWindow source) : base(source)
        {
            if (source.baseSceneNode != null)
            {
                this.baseSceneNode = source.baseSceneNode.Clone(true, false);
                this.baseSceneNode.GUID = this.ObjectGuid;
                this.baseSceneNode.Selectable = true;
                this.baseSceneNode.LockDispose = true;
            }
            else
                this.baseSceneNode = null;

            // loadedMaterials is never null after copying; it stays empty when the source had no
            // loaded node.
            this.loadedMaterials = new MaterialList();
            // instantiate the moved object node if already defined
            if (this.baseSceneNode != null)
                this.baseSceneNode.ExtractMaterials(this.loadedMaterials);

            if (source.binderSceneNode != null)
            {
                this.binderSceneNode = source.binderSceneNode.Clone(true, false);
                this.binderSceneNode.GUID = this.ObjectGuid;
                this.binderSceneNode.Selectable = true;
                this.binderSceneNode.LockDispose = true;
            }
            else
                this.binderSceneNode = null;

            // rebuild the visualization material list
            this.UpdateVisuMaterials();
        }


        /// <summary>
        /// Serialized data that has no AdditionalElementsProperties block gets a fresh one of
        /// subtype 0, so code that dereferences AdditionalElementsProps without a check (such as
        /// the ChangedList branch of OnAppliedData) finds a block.
        /// </summary>
        protected BaseWindow(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            if (this.AdditionalElementsProps == null)
                this.Properties.Add(new Openings.AdditionalElementsProperties(GetType(), 0));
        }


        [AssignablePropertyAttribute(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.None)]
        public Openings.BaseWindowProperties WindowProps
        {
            get
            {
                // Returns null when no BaseWindowProperties block is present. UpdateWindow stops
                // early in that case, but Width, Height and Level dereference it directly, so they
                // need the block.
                return this.objectProps.GetTypedObject(typeof(Openings.BaseWindowProperties)) as Openings.BaseWindowProperties;
            }
        }


        public override Openings.OpeningRepresentationProperties RepresentationProps
        {
            get
            {
                // Looks up the WindowRepresentationProperties block and exposes it as the general
                // opening representation type. The result is null when the block is absent.
                return this.objectProps.GetTypedObject(typeof(Openings.WindowRepresentationProperties)) as Openings.OpeningRepresentationProperties;
            }
        }

        [AssignablePropertyAttribute(typeof(ResourceHelper), "strRepresentationProps", AssignablePropertyType.NoSerialize)]
        public Openings.WindowRepresentationProperties WindowRepresentationProps
        {
            get
            {
                return this.objectProps.GetTypedObject(typeof(Openings.WindowRepresentationProperties)) as Openings.WindowRepresentationProperties;
            }
        }


        [AssignablePropertyAttribute(typeof(ResourceHelper), "strSillProps", AssignablePropertyType.None)]
        public Openings.SillProperties SillProps
        {
            get
            {
                return this.objectProps.GetTypedObject(typeof(Openings.SillProperties)) as Openings.SillProperties;
            }
        }


        /// <summary>
        /// Without dialog arguments (for example when data is applied from undo) the window is
        /// fully rebuilt, and the sill text is refreshed only when the applied data is
        /// representation data or null. With dialog arguments the reason picks how much work is
        /// done: from a geometry-free update up to a full reload.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);

            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                UpdateWindow(true, true, false);
                if (eventArgs != null && (eventArgs.Data is Openings.WindowRepresentationProperties || eventArgs.Data == null))
                    this.UpdateSillText();  // text is a child object which may be created after undo
            }
            else
            {
                switch (eventArgs.EventArgs.Reason)
                {
                    case DialogChangeReason.ChangedSingleValue:
                        // A single changed value never reloads the object file. Solids are rebuilt
                        // only from update level 300 upward: level 300 reconstructs, level 299
                        // only repositions the nodes and refreshes materials.
                        this.UpdateWindow(false, (eventArgs.EventArgs.UpdateLevel >= 300), false);
                        break;
                    case DialogChangeReason.ChangedMultipleValues:
                        this.UpdateWindow(true, true, false);
                        break;
                    case DialogChangeReason.ChangedList:
                        // A changed material list remaps the sill and additional-element materials
                        // into visualizationMaterials and pushes them to the existing nodes
                        // without rebuilding geometry. Both property blocks must exist here.
                        this.SillProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
                        this.AdditionalElementsProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
                        this.UpdateSceneMaterials();
                        break;
                    case DialogChangeReason.ResetValues:
                        this.UpdateSceneMaterials();
                        break;
                }
            }
        }


        /// <summary>
        /// Refuses any modification set that includes Resize or Copy: Move | Resize gives false,
        /// while Move alone gives true.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            if (FlagSet.AnyFlagsSet(modification, Modifications.Resize | Modifications.Copy))
                return false;
            else
                return true;
        }

        public override ToolConstraint GetMutationConstraint(Tool tool, Modifications modification)
        {
            // Inside a wall, the constraint ties the tool to that parent wall; other parents use
            // the base constraint.
            if (this.Parent != null && this.Parent is BaseWall)
                return new WallElementToolConstraint(tool, this as BConstructionalElement, this.Parent as BaseWall);
            else
                return base.GetMutationConstraint(tool, modification);
        }


        /// <summary>
        /// Builds a copy with a new identity. The fresh GUID is written to both scene nodes and to
        /// the visualization object, so that no node of the copy keeps the source's GUID.
        /// </summary>
        public override object Clone()
        {
            BaseWindow o = new BaseWindow(this);

            o.objectGuid = Guid.NewGuid();
            if (o.baseSceneNode != null)
                o.baseSceneNode.GUID = o.objectGuid;
            if (o.binderSceneNode != null)
                o.binderSceneNode.GUID = o.objectGuid;

            if (o.visualizationObject != null)
                o.visualizationObject.GUID = o.objectGuid;

            return o;
        }

        /// <summary>
        /// Unlike Clone, keeps the GUID that the base copy carries. UpdateSillText relies on this
        /// when it matches an undo snapshot by ObjectGuid.
        /// </summary>
        public override object CloneUndo()
        {
            return new BaseWindow(this);
        }


        /// <summary>
        /// origs and copies are parallel lists: the original of this copy sits at the same index in
        /// origs. The sill text of that original is cloned and appended to both lists as a pair,
        /// with the clone's Tag pointing to the original text. The return value is the base result,
        /// whatever happens to the text.
        /// </summary>
        public override bool PrepareForCopying(bool notifyDereferencedObjects, BaseObjectCollList origs, BaseObjectCollList copies)
        {
            bool retVal = base.PrepareForCopying(notifyDereferencedObjects, origs, copies);
            if (retVal)
            {
                // Add this object's text to lists
                Openings.BSillText text = null;
                int textIndex = -1;
                BaseWindow thisWindow = null;
                // When this object is not in copies, or its counterpart in origs is not a
                // BaseWindow, the method returns false instead of the base result.
                int thisWindowIndex = copies.IndexOf(this);
                if (thisWindowIndex >= 0)
                    thisWindow = origs[thisWindowIndex] as BaseWindow;

                // Check this is not pasting into the same document.
                if (thisWindow == null)
                    return false;

                text = thisWindow.FindSillText();
                if (text != null)
                {
                    // A sill text that is already in origs was selected for copying on its own, so
                    // it is not added a second time.
                    if (!origs.Contains(text))
                    {
                        // Make clone the child object
                        Openings.BSillText copyText = null;
                        if (text.IsMutableBy(Modifications.Copy))
                            copyText = text.Clone() as Openings.BSillText;

                        if (copyText != null)
                        {
                            copyText.Tag = text;

                            // Add into lists
                            origs.Add(text);
                            copies.Add(copyText);
                            // If the text's own preparation fails, the pair is removed again so
                            // that origs and copies stay aligned. The copying event fires only
                            // after a successful pair was added.
                            if (copyText.PrepareForCopying(false, origs, copies))
                            {
                                CopyObjectsEventArgs ea = new CopyObjectsEventArgs(copies);
                                thisWindow.Document.FireObjectsCopyingEvent(ea);
                            }
                            else
                            {
                                origs.Remove(text);
                                copies.Remove(copyText);
                            }
                        }
                    }
                }
            }

            return retVal;
        }


        public override string GetTypeName(TypeNameCase nameCase)
        {
            // Singular, plural and genitive names come from resources; any other case falls
            // through to the base name.
            switch (nameCase)
            {
                case TypeNameCase.Singular:
                    return ResourceHelper.GetString("strWindowSingular");
                case TypeNameCase.Plural:
                    return ResourceHelper.GetString("strWindowPlural");
                case TypeNameCase.Genitive:
                    return ResourceHelper.GetString("strWindowGenitive");
            }

            return base.GetTypeName(nameCase);
        }


        public override System.Collections.IList PreparePageDialog(CyDialogPageArgs args)
        {
            // Without arguments no pages are added and null is returned.
            if (args == null)
                return null;

            // add WindowProps to the page dialog
            System.Collections.IList retVal = this.AddDialogPages(args);

            args.PageDialog.PreviewEventHandling = PageEventHandlingType.NoTouch;

            return retVal;
        }


        public override ISceneNode CreateVisualizationObject()
        {
            // Always does a full reload and solid construction before handing out the grouped
            // node.
            this.UpdateWindow(true, true, false);

            return this.GetVisualizationObject();
        }

        public override ISceneNode GetVisualizationObject()
        {
            // Built lazily; the result stays null when neither the loaded node nor the binder
            // exists yet.
            if (this.visualizationObject == null)
            {
                if (this.baseSceneNode == null && this.binderSceneNode == null)
                    return this.visualizationObject;

                this.visualizationObject = SceneManager.CreateGroupNode();
                // Keep skin of the door opening to manage selection of whole door
                if (this.baseSceneNode != null)
                {
                    // The base node carries a fresh GUID only while it is being added, and gets
                    // ObjectGuid back afterwards. The group, the base child and the binder
                    // therefore all end with this object's GUID.
                    this.baseSceneNode.GUID = Guid.NewGuid();
                    this.visualizationObject.AddChild(this.baseSceneNode);
                }

                if (this.binderSceneNode != null)
                    this.visualizationObject.AddChild(this.binderSceneNode);

                this.visualizationObject.GUID = this.ObjectGuid;
                if (this.baseSceneNode != null)
                    this.baseSceneNode.GUID = this.ObjectGuid;
                this.visualizationObject.Selectable = true;
                this.visualizationObject.LockDispose = true;

                // Materials and placement are applied once when the group is created; later
                // changes go through UpdateSceneMaterials and TransformScene.
                this.UpdateSceneMaterials();
                this.TransformScene();
            }

            return this.visualizationObject;
        }


        /// <summary>
        /// Mirroring is chosen when the hinge setting disagrees with the contour read from the
        /// file: LeftHinge false with a SingleLeafLeftHinge contour mirrors, and so does LeftHinge
        /// true with a SingleLeafRightHinge contour. Any other type, or missing properties or
        /// contour, leaves the solid unmirrored. The flag is set before TransformScene runs at the
        /// end, which mirrors the loaded node and reverts its faces.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            // use ElementContour.ElementType to determine whether mirroring is necessary
            this.mirrorOpeningSolid = false;
            Openings.BaseWindowProperties windowProps = this.WindowProps;
            if (windowProps != null && this.ElementContour != null)
            {
                if (((!windowProps.LeftHinge && this.ElementContour.ElementType == BaseOpeningObject.OpeningObjectType.SingleLeafLeftHinge) ||
                    (windowProps.LeftHinge && this.ElementContour.ElementType == BaseOpeningObject.OpeningObjectType.SingleLeafRightHinge)))
                {
                    this.mirrorOpeningSolid = true;
                }
            }

            base.ConstructSolidGeometry();

            // The binder's dispose lock is cleared before the visualization object is disposed.
            // CreateBinderSceneNode builds a new binder below in any case.
            if (this.binderSceneNode != null)
                this.binderSceneNode.LockDispose = false;

            this.DisposeVisualizationObject(false);
            // The base geometry is built and then cleared, before this class adds its own sill and
            // shutter solids.
            base.ClearSolidGeometry();

            // Opening solid is moved to the starting plane
            this.CreateSill();

            // Create profile elements: shutter and fold
            Openings.AdditionalElementsProperties addProps = this.AdditionalElementsProps;
            // UpdateShutter runs before the shutter solid is created. shutterMatID comes from the
            // last UpdateVisuMaterials, and a null addProps gives no shutter.
            this.UpdateShutter(false);
            Solid shutter = addProps?.CreateShutterSolid(this, this.shutterMatID, false);
            if (shutter != null)
                this.solids.Add(shutter);
            // The binder is built only after all solids are in this.solids, because it makes one
            // child node per solid.
            this.CreateBinderSceneNode();

            // add child nodes to existing node or create complete new visualization object...
            if (this.AdditionalElementsProps != null)
            {
                // The loaded shutter node is attached only for shutter types other than None and
                // Lintel, and only when one was loaded.
                if (addProps?.ShutterType != ShutterType.None)
                {
                    if (addProps?.ShutterType != ShutterType.Lintel && this.loadedShutter != null)
                        this.binderSceneNode.AddChild(this.loadedShutter);
                }
            }

            // The comparison with true treats a missing AdditionalElementsProps as "no fold".
            if (addProps?.FoldProps.Create == true)
            {
                // The fold is built at half the opening depth with the fold material index.
                ISceneNode foldSN = addProps.FoldProps.BuildFold(this.Depth / 2, this.foldMatID, false);
                this.binderSceneNode.AddChild(foldSN);
            }

            // Runs last so that the new binder and the mirror flag are both applied to the current
            // placement.
            this.TransformScene();
        }


        public override double Width // redirect Width and ..
        {
            // Width and Height read and write the BaseWindowProperties block directly, so
            // WindowProps must not be null when they are used.
            get { return this.WindowProps.Width; }
            set { this.WindowProps.Width = value; }
        }

        public override double Height // ..Height to the BaseOpeningProperties
        {
            get { return this.WindowProps.Height; }
            set { this.WindowProps.Height = value; }
        }

        [AssignablePropertyAttribute(typeof(ResourceHelper), "strOpeningProps", AssignablePropertyType.None)]
        public override Openings.BaseOpeningProperties OpeningProps
        {
            get { return base.OpeningProps; }
        }

        public override Openings.OpeningObjectProperties OpeningObjectProps
        {
            get
            {
                // Returns the same BaseWindowProperties block as WindowProps, exposed as the
                // opening-object property type.
                return this.objectProps.GetTypedObject(typeof(Openings.BaseWindowProperties)) as Openings.OpeningObjectProperties;
            }
        }


        public override void OnReconstructSolidGeometry()
        {
            // Repeated calls do nothing once reconstruction has been done.
            if (this.reconstructedSolidGeometry)
                return;

            this.OnParentChanged();

            // Reloads the object file and re-sorts the loaded and shutter materials from the
            // current visualization list, without constructing solids here; the base call follows.
            this.UpdateWindow(true, false, true);

            base.OnReconstructSolidGeometry();
        }


        public override List<HatchFillProperties> OrigFillProps
        {
            get
            {
                // Returns a new single-entry list on each call, holding the top-view fill of the
                // representation properties, which must exist.
                return new List<HatchFillProperties>() { RepresentationProps.TopViewFillProps };
            }
        }

        public override LineProperties OrigLineProps
        {
            get
            {
                return RepresentationProps.TopViewLineProps;
            }
        }


        public override void OnNewStoryInserted(Model.BStory story, double offset)
        {
            // Makes sure the grouped visualization node exists before the base class handles the
            // new story.
            this.visualizationObject = this.GetVisualizationObject();
            base.OnNewStoryInserted(story, offset);
        }


        public override double Level
        {
            // Level is the window's parapet height; UpdateWindow uses it to correct the vertical
            // placement.
            get { return this.WindowProps.ParapetHeight; }
            set { this.WindowProps.ParapetHeight = value; }
        }

        
        /// <summary>
        /// Central update. It can correct the level, reload the object file and handle its
        /// materials, then either construct solids or only reposition the nodes. Every call that
        /// finds window properties ends by rebuilding the visualization material list.
        /// reloadObjectFile is ignored when the file name is empty or the file does not exist, and
        /// rebuildLoadedMaterials forces the current materials to be re-sorted and reassigned.
        /// </summary>
        public void UpdateWindow(bool reloadObjectFile, bool constructSolidGeometry, bool rebuildLoadedMaterials)
        {
            Openings.BaseWindowProperties windowProps = this.WindowProps;
            if (windowProps == null)
                return;

            // Make sure level is valid
            if (this.Foil != null)
            {
                // delta is the height of the opening's centre above the working plane, minus half
                // the height, which is the current parapet. Example: translation z 3.0, Height
                // 1.2, plane z 0 gives delta 2.4. With Level 0.9 the window moves by 0.9 - 2.4 =
                // -1.5 to z 1.5, which is the parapet plus half the height.
                double deltaTransform = transformation.ExtractTranslate().z - 0.5 * Height - this.Foil.WorkingPlane.PlanePoint.z;

                if (!Util.NearEqual(deltaTransform, Level))
                    transformation.Move(0, 0, Level - deltaTransform);
            }

            // Reload the OMT symbol
            string objectFile = null;
            if (reloadObjectFile)
            {
                objectFile = windowProps.ObjectFile;
                // With no usable file the node is left as it is, and only the material list is
                // rebuilt here before geometry is updated.
                if (string.IsNullOrEmpty(objectFile) || !System.IO.File.Exists(objectFile))
                {
                    reloadObjectFile = false;
                    this.UpdateVisuMaterials();
                }
            }

            if (reloadObjectFile)
            {
                bool useLoadedMaterials = true;
                // Loaded materials are reused only when the same file is reloaded, compared
                // without case ("A.omt" equals "a.omt"); rebuildLoadedMaterials always counts as
                // reuse.
                if (string.IsNullOrEmpty(this.latestObjectFile) || string.Compare(this.latestObjectFile, objectFile, true) != 0)
                    useLoadedMaterials = false;
                if (rebuildLoadedMaterials)
                    useLoadedMaterials = true;

                // dispose old data if there is any
                if (this.baseSceneNode != null)
                {
                    // Materials that will not be reused are unlocked so that they can go with the
                    // disposed node. Reused ones stay locked and survive for reassignment to the
                    // new node.
                    if (!useLoadedMaterials)
                    {
                        foreach (IMaterial material in this.loadedMaterials)
                            material.LockDispose = false;
                    }
                    this.baseSceneNode.LockDispose = false;
                    SceneManager.DisposeSceneNode(this.baseSceneNode);
                    this.baseSceneNode = null;
                    if (!useLoadedMaterials)
                        this.loadedMaterials.Clear();
                }

                // The node is reloaded from the file on every reload, centred, and tagged with
                // this object's GUID so that it can be selected as the window.
                this.baseSceneNode = SceneManager.LoadSceneNode(objectFile);
                this.baseSceneNode.HardCenterObject();
                this.baseSceneNode.GUID = this.ObjectGuid;
                this.baseSceneNode.Selectable = true;
                this.baseSceneNode.LockDispose = true;

                this.latestObjectFile = objectFile;

                // Update floor offset e.g. this may depend on the opening object
                // Reconstruct ObjectBegin, ObjectEnd and object depth information. This allows e.g. switching between openings
                // only read if not already set from file
                this.elementContour = BaseOpening.ReadOpeningElementChunkFromSceneNode(this.baseSceneNode);

                // A freshly loaded node has not had its faces reverted. TransformScene uses this
                // flag to decide whether RevertFaces must run.
                this.objectReverted = false;

                // Update data from SceneNode
                PersistentSymbol symbolData = SymbolLoader.ReadSymbolChunkFromSceneNode(this.baseSceneNode);
                if (symbolData != null)
                    this.elementSymbol = symbolData.V2DObjects;
                // The node's extents are the divisors for scaling the loaded node to the opening
                // size in TransformScene.
                this.objectSize = this.baseSceneNode.GetWorldExtends();

                // ReassignMaterials needs this
                if (rebuildLoadedMaterials)
                {
                    if (this.loadedMaterials == null)
                        this.loadedMaterials = new MaterialList();

                    if (this.loadedShutterMaterials == null)
                        this.loadedShutterMaterials = new MaterialList();

                    // Re-sorts the current visualization list. Entries that are not
                    // window-property materials go to loadedShutterMaterials when their index was
                    // recorded in LoadedShutterMaterialIds, and to loadedMaterials otherwise. This
                    // depends on UpdateVisuMaterials having recorded those indices last time.
                    this.loadedMaterials.Clear();
                    this.loadedShutterMaterials.Clear();

                    // Extract loaded materials, sort for shutter materials
                    for (int i = 0; i < this.visualizationMaterials.Count; i++)
                    {
                        IMaterial mat = this.visualizationMaterials[i];
                        if (!windowProps.Materials.ContainsVisuMaterial(mat))
                        {
                            if (this.AdditionalElementsProps != null && this.AdditionalElementsProps.LoadedShutterMaterialIds.Contains(i))
                            {
                                this.loadedShutterMaterials.Add(mat);
                            }
                            else
                            {
                                this.loadedMaterials.Add(mat);
                            }
                        }
                    }

                    // reassign loaded materials
                    this.baseSceneNode.ReassignMaterials(this.loadedMaterials);
                }
                else if (!useLoadedMaterials)
                {
                    // reassign loaded materials
                    if (this.loadedMaterials == null)
                        this.loadedMaterials = new MaterialList();
                    // A different file, or the first load, takes its materials from the new node.
                    this.baseSceneNode.ExtractMaterials(this.loadedMaterials);
                }
                else
                {
                    // The same file again gets the materials kept from the previous load.
                    this.baseSceneNode.ReassignMaterials(this.loadedMaterials);
                }
            }

            // Construct geometry including visualization
            if (constructSolidGeometry)
                this.ConstructSolidGeometry();
            else
                this.TransformScene();

            // Runs after geometry so that material ids and LoadedShutterMaterialIds match the
            // final list.
            this.UpdateVisuMaterials();
        }


        public override V2DObjectList CreateDefaultTopViewRepresentation(Poly3 topViewPoly)
        {
            V2DObjectList v2dList = new V2DObjectList();

            Openings.WindowRepresentationProperties windowReps = this.WindowRepresentationProps;
            // Returns an empty list when there are no representation properties or the default
            // type is None.
            if (windowReps == null || windowReps.DefaultRepresentationType == WindowRepresentationProperties.WindowRepresentationType.None)
                return v2dList;

            // The representation is drawn along the top-view polygon from 0 to the window width,
            // with the rabbet, jamb and line-distance settings.
            DrawWindowRepresentation(v2dList, topViewPoly, 0, this.Width,
                windowReps.DefaultRepresentationType, windowReps.TopViewLineProps,
                windowReps.UseRabbetDepth, windowReps.JambWidth, windowReps.LineDistance);

            return v2dList;
        }


        public Openings.BSillText FindSillText()
        {
            // Without an object foil there is nothing to search, so the result is null.
            if (this.objectFoil == null)
                return null;

            foreach (IBaseObject obj in this.objectFoil.BaseObjectList)
            {
                Openings.BSillText text = obj as Openings.BSillText;
                // Returns the first sill text on the foil whose parent is this window.
                if (text != null && text.Parent == this)
                    return text;
            }

            return null;
        }


        /// <summary>
        /// Places the loaded node and the binder. The loaded node is mirrored when needed, scaled
        /// to the window size, then placed and shifted in depth to the rabbet position; the binder
        /// only takes the placement raised by floorOffset.
        /// </summary>
        private void TransformScene()
        {
            if (this.baseSceneNode != null)
            {
                Openings.BaseOpeningProperties openingProps = this.OpeningProps;
                Openings.BaseWindowProperties windowProps = this.WindowProps;
                if (windowProps != null && this.objectSize != null)
                {
                    Matrix4 relTrans;
                    if (this.mirrorOpeningSolid)
                    {
                        relTrans = Matrix4.Mirror(Plane.planeYZ);

                        // Mirroring reverses face orientation, so faces are reverted exactly once
                        // when mirroring starts and once more when it stops; objectReverted tracks
                        // which state the node is in.
                        if (!this.objectReverted)
                        {
                            this.baseSceneNode.RevertFaces();
                            this.objectReverted = true;
                        }
                    }
                    else
                    {
                        relTrans = new Matrix4();

                        if (this.objectReverted)
                        {
                            this.baseSceneNode.RevertFaces();
                            this.objectReverted = false;
                        }
                    }
                    // Scales the loaded node to the opening. Example: Width 1.2 with extent x 1.0
                    // gives 1.2; Height 1.5, floorOffset 0.1 and extent z 1.4 give (1.5 - 0.1) /
                    // 1.4 = 1.0. Depth is not scaled.
                    relTrans.PostScale(windowProps.Width / this.objectSize.x, 1, (windowProps.Height - this.floorOffset) / this.objectSize.z);

                    relTrans.PostConcat(this.transformation.Matrix);

                    // reset object and move to start plane
                    double moveDepth = (0.5 * this.parentDepth) - (this.elementContour.DepthCorrection + 0.5 * this.elementContour.ElementThickness);

                    // Reset relative transformation if alignment is different according to the rabbet depth
                    if (openingProps != null)
                    {
                        switch (openingProps.RabbetType)
                        {
                            case RabbetType.Outside:
                                // Example: parentDepth 0.3, DepthCorrection 0 and thickness 0.08
                                // give moveDepth 0.15 - 0.04 = 0.11. With rabbet depth 0.05, an
                                // outside rabbet gives 0.11 - (0.05 - 0.08) = 0.14; any other type
                                // gives 0.11 - 0.05 = 0.06.
                                moveDepth -= (openingProps.RabbetDepth - this.elementContour.ElementThickness);
                                break;
                            default:
                                moveDepth -= openingProps.RabbetDepth;
                                break;
                        }
                    }

                    // The node is shifted against the reference normal by moveDepth and raised by
                    // half the floor offset, matching the height reduced by floorOffset in the
                    // scale.
                    Vector3 offVector = this.refNormal * -moveDepth;
                    offVector.z = 0.5 * this.floorOffset;
                    relTrans.PostTranslate(offVector);

                    this.baseSceneNode.TransformControl.SetTransform(relTrans);
                }
                else
                {
                    // Without window properties or extents the loaded node gets only the
                    // placement, without scaling or depth offset.
                    this.baseSceneNode.TransformControl.SetTransform(this.transformation);
                }
            }

            if (this.binderSceneNode != null)
            {
                this.binderSceneNode.TransformControl.SetTransform(this.transformation);
                // The binder is raised by the full floorOffset above the placement.
                this.binderSceneNode.TransformControl.MoveBy(0, 0, this.floorOffset);
            }
        }


        /// <summary>
        /// Rebuilds visualizationMaterials in a fixed order: loaded materials, sill materials,
        /// additional-element materials, then loaded shutter materials. Each index is reset before
        /// remapping, so the ids are taken fresh from this rebuild.
        /// </summary>
        private void UpdateVisuMaterials()
        {
            Openings.SillProperties sillProps = this.SillProps;

            this.visualizationMaterials.Clear();
            if (this.loadedMaterials != null)
                this.visualizationMaterials.AddRange(this.loadedMaterials);
            if (sillProps != null)
            {
                // Sill ids are updated only when both sill materials exist; otherwise insideMatID
                // and outsideMatID keep their previous values.
                if (sillProps.InsideMaterial != null && sillProps.OutsideMaterial != null)
                {
                    sillProps.InsideMaterial.ResetVisuMaterialIndex();
                    sillProps.OutsideMaterial.ResetVisuMaterialIndex();
                    sillProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
                    this.insideMatID = sillProps.InsideMaterial.VisuMaterialIndex;
                    this.outsideMatID = sillProps.OutsideMaterial.VisuMaterialIndex;
                }
            }

            // additional elements
            Openings.AdditionalElementsProperties addProps = this.AdditionalElementsProps;
            if (addProps != null)
            {
                addProps.FoldProps.Material.ResetVisuMaterialIndex();
                addProps.ShutterMaterial.ResetVisuMaterialIndex();
                addProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
                this.foldMatID = addProps.FoldProps.Material.VisuMaterialIndex;
                this.shutterMatID = addProps.ShutterMaterial.VisuMaterialIndex;

                // The loaded shutter materials are appended last and their indices recorded.
                // Example: 9 entries before and 2 shutter materials store ids 9 and 10, which
                // UpdateWindow later uses to pick them out again.
                addProps.LoadedShutterMaterialIds.Clear();
                int oldMatCount = this.visualizationMaterials.Count;
                if (this.loadedShutterMaterials?.Count > 0)
                {
                    this.visualizationMaterials.AddRange(this.loadedShutterMaterials);
                    for (int i = oldMatCount; i < (oldMatCount + this.loadedShutterMaterials.Count); i++)
                        addProps.LoadedShutterMaterialIds.Add(i);
                }
            }
        }


        private void CreateSill()
        {
            Openings.BaseOpeningProperties openingProps = this.OpeningProps;
            Openings.SillProperties sillProps = this.SillProps;
            // A sill needs opening properties, sill properties and a contour; if any is missing,
            // no sill solids are added.
            if (openingProps == null || sillProps == null || this.elementContour == null)
                return;

            // Sill solids are appended to this.solids with the current inside and outside material
            // ids, so UpdateVisuMaterials must have run before this.
            sillProps.CreateSolids(this.solids, this, openingProps, this.elementContour, this.insideMatID, this.outsideMatID);
        }


        private void CreateBinderSceneNode()
        {
            // Destroys anything we have already done in this class!
            if (this.binderSceneNode != null)
            {
                // Before the old binder is disposed, the sill, fold and shutter materials it uses
                // are locked, so that they stay in visualizationMaterials for the new binder. Ids
                // outside the list range are skipped.
                if (this.insideMatID >= 0 && this.insideMatID < this.visualizationMaterials.Count)
                    this.visualizationMaterials[this.insideMatID].LockDispose = true;
                if (this.outsideMatID >= 0 && this.outsideMatID < this.visualizationMaterials.Count)
                    this.visualizationMaterials[this.outsideMatID].LockDispose = true;
                if (this.foldMatID >= 0 && this.foldMatID < this.visualizationMaterials.Count)
                    this.visualizationMaterials[this.foldMatID].LockDispose = true;
                if (this.shutterMatID >= 0 && this.shutterMatID < this.visualizationMaterials.Count)
                    this.visualizationMaterials[this.shutterMatID].LockDispose = true;
                
                this.binderSceneNode.LockDispose = false;
                SceneManager.DisposeSceneNode(this.binderSceneNode);
                this.binderSceneNode = null;
            }

            // The new group gets this object's GUID at once, but becomes selectable and
            // dispose-locked only after all solid nodes are added.
            this.binderSceneNode = SceneManager.CreateGroupNode();
            this.binderSceneNode.GUID = this.ObjectGuid;

            // construct new visualization object from faces
            foreach (Solid solid in this.solids)
            {
                ISceneNode solidVisuObject = solid.VisualizationObject(this.VisualizationMaterials);
                this.binderSceneNode.AddChild(solidVisuObject);
            }

            this.binderSceneNode.Selectable = true;
            this.binderSceneNode.LockDispose = true;
        }


        private void UpdateSceneMaterials()
        {
            // Does nothing until a visualization object has been created.
            if (this.visualizationObject == null)
                return;

            this.UpdateSceneNodeMaterials(this.visualizationObject);
        }


        /// <summary>
        /// Walks the node tree recursively. Each node with a valid material index gets that
        /// material copied in, and matching sill, fold or shutter ids also copy the texture
        /// transform; when ids coincide, the last matching copy wins. Nodes with an index outside
        /// the list keep their material, but their children are still visited.
        /// </summary>
        private void UpdateSceneNodeMaterials(ISceneNode node)
        {
            if (node == null)
                return;

            if (node.SolidMaterialIndex >= 0 && node.SolidMaterialIndex < this.visualizationMaterials.Count)
            {
                node.Material.CopyFrom(this.visualizationMaterials[node.SolidMaterialIndex], false);

                // apply the texture transformation of the sill and additional elements
                if (node.SolidMaterialIndex == this.insideMatID && this.SillProps != null)
                    node.TextureTransform.CopyValuesFrom(this.SillProps.Inside.TextureTransform);
                if (node.SolidMaterialIndex == this.outsideMatID && this.SillProps != null)
                    node.TextureTransform.CopyValuesFrom(this.SillProps.Outside.TextureTransform);
                if (node.SolidMaterialIndex == this.foldMatID && this.AdditionalElementsProps != null)
                    node.TextureTransform.CopyValuesFrom(this.AdditionalElementsProps.FoldProps.TextureTransform);
                if (node.SolidMaterialIndex == this.shutterMatID && this.AdditionalElementsProps != null)
                    node.TextureTransform.CopyValuesFrom(this.AdditionalElementsProps.LintelTextureTransform);
            }

            for (int i = 0; i < node.ChildCount; i++)
                this.UpdateSceneNodeMaterials(node.GetChild(i));
        }


        private void UpdateSillText()
        {
            Openings.WindowRepresentationProperties representationProps = this.WindowRepresentationProps;
            if (representationProps == null)
                return;

            Openings.BSillText sillText = this.FindSillText();

            // The text is created only when it is to be shown and none exists yet, with default
            // text properties and this window as its parent.
            if (representationProps.ShowSillText && sillText == null)
            {
                // update the WindowText even if the Window geometry has not been updated.
                TextProperties textProps = new TextProperties(typeof(Openings.BSillText), 0);

                textProps.ReadDefaults(new CyDialogDefaultsEventArgs(textProps, false));

                sillText = new Openings.BSillText(this.objectDocument, this, CyCore.Application.ActiveView, textProps);
            }
            else if (!representationProps.ShowSillText && sillText != null)
            {
                // The text is removed without an undo entry. If the top cloned object of the
                // current undo entry is a snapshot of this same window (same GUID), the removed
                // text is re-parented to that snapshot.
                this.objectDocument.Remove(sillText, Document.UndoMode.NoUndo);
                if (this.Document.DocUndoManager.CurrentEntry != null)
                {
                    Object cloned = this.Document.DocUndoManager.CurrentEntry.ClonedObjStack.Peek();
                    if (cloned != null)
                    {
                        BaseWindow clonedWindow = cloned as BaseWindow;
                        if (clonedWindow != null && clonedWindow.ObjectGuid == this.objectGuid)
                            sillText.Parent = clonedWindow;
                    }
                }
            }
        }


        // should be overridden by AEC objects, because the natural properties do not apply
        public override void FinalizeGroupDissolving(bool move)
        {
            // The base work runs first; the sill text is then created or removed to match the
            // representation settings.
            base.FinalizeGroupDissolving(move);
            this.UpdateSillText();   // text is a child object which may be created after group dissolving
        }

        public override bool SupportPosText
        {
            get
            {
                // Position text is supported only while the parent is a wall.
                return this.Parent is BaseWall;
            }
        }


        public override double PositionTextAngle
        {
            get
            {
                // The text follows the parent wall's centre-line angle, and is 0 outside a wall.
                BaseWall parentWall = this.Parent as BaseWall;
                if (parentWall != null)
                    return new Line2(parentWall.CenterLine).Angle;
                return 0;
            }
        }


        public override Vector3 GetTextPosition()
        {
            BaseWall parentWall = this.Parent as BaseWall;
            // Places the text on a parallel to the wall centre line, offset by 0.5 plus half the
            // wall thickness (0.65 for a 0.3 wall), at the middle of the centre line's length.
            if (parentWall != null)
                return parentWall.CenterLine.CreateParallel(0.5 + parentWall.Thickness / 2).CreateCollinearPoint(parentWall.CenterLine.Length / 2);
            else
                return base.GetTextPosition();
        }


        public override bool PositionTextVisible
        {
            get
            {
                // onlt show text if wall is visible
                VisibilitySubType childTypes = Application.ActiveView.ViewMap.ViewMan.ViewVisibilities.ExcludedSubTypes.Find(t => t.BaseObjectType == typeof(BChildTextPosition));
                // Visible when the active view has no excluded-subtype entry for child position
                // texts; otherwise the flag at index 1 of that entry decides.
                if (childTypes == null)
                    return true;
                return !childTypes.Flags[1];
            }
        }
    }
}
