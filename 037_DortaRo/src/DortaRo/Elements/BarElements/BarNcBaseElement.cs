/*
 * Provides the shared behaviour of bar elements whose geometry comes from an NC node tree, the
 * Bough, which is held in the element's BarNcBaseProperties. ConstructSolidGeometry is the central
 * step: it writes the first material's visualization index and the cross-section sizes into the
 * Bough, lets the owning NcTree build solids, optionally adds an axis cylinder, and then subtracts
 * difference elements. Dialog application, deserialization, axis moves and view rebuilds all lead
 * into it. Manual-status flags on the properties choose line colours in 2D views and decide
 * whether manual mode is possible, and several paths set those flags. Box parameters are a
 * placement matrix plus length and cross-section, taken either from a working-plan page of a brick
 * solid or from the Bough matrix; they feed mutation origins, toggle offsets and the axis
 * cylinder.
 */
#region

using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using FenviVan.MelvaTix.Elements;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Tools;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Resources;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using DortaRo.Common.Tools;
using FenviVan.MelvaTix;
using Torvolio.CyNcStruct;
#endregion

namespace DortaRo.Elements.BarElements
{
    /// <summary>
    /// The class NcElement.
    /// Base class to all elements defined in the header tree (Bough)
    /// 
    /// </summary>
    [Serializable]
    public abstract class BarNcBaseElement : NcElement, IAECTreeElement,
                                             ISerializable, IToggleOffsetProvider, INcElement
    {

        // Variables
        internal bool ManualOverride = false;
        /// <summary>
        /// Extrusion tool exposed read-only through Tool3D; nothing in this class assigns it.
        /// </summary>
        public TorvolioTool3dUniversal universalTool3D;
        /// <summary>
        /// Bit flags read by ConstructSolidGeometry: the Custom bit suppresses the tree-built
        /// solids, and the Axial bit adds an axis cylinder. With 0 only the standard solids are
        /// produced.
        /// </summary>
        public int viewTypeFlags = 0; // Default zeichnen mit Standard Material

        /// <summary>
        /// When non-null, these solids replace the tree-built geometry entirely.
        /// ConstructSolidGeometry copies them and returns before building the tree, adding the axis
        /// cylinder or subtracting difference elements.
        /// </summary>
        protected SolidObjCollection mExternResultObjs = null;
        // ~Variables

        // Abstract Methods
        public abstract override Object Clone();

        /// <summary>
        /// Clone and CloneUndo are left to each concrete bar type, so every subclass decides what
        /// state a copy carries.
        /// </summary>
        public abstract override Object CloneUndo();

        // ~Abstract Methods

        // Constructors

        /// <summary>
        /// Default constructor for NcElement-instances
        /// </summary>
        public BarNcBaseElement(Document doc, AECProperties properties, bool cloneVisuMat)
            : base(doc)
        {
            // A null properties object leaves objectProps empty. NcBaseProperties will later
            // create and add a default BarBaseProperties on first access.
            if (properties != null)
            {
                // Properties are added before the material work so the element already owns them
                // when the visualization materials are synchronised.
                objectProps.Add(properties);

                // With cloneVisuMat set, the materials get their own visualization materials
                // instead of sharing the ones the properties came with.
                if (cloneVisuMat)
                    properties.Materials.CloneOrInstantiateVisuMaterials();

                // material libraries may be corrupt
                if (visualizationMaterials != null && visualizationMaterials.Count < 1)
                {
                    // When the element's visualization material list exists but is empty, every
                    // material index is reset first, so that no material keeps an index into a
                    // list with no entries.
                    foreach (IAECMaterial material in properties.Materials)
                        ((AECMaterial) material).ResetVisuMaterialIndex();
                }
                // Runs whether or not the reset above happened, tying the materials to this
                // element's visualization material list.
                properties.Materials.UpdateVisuMaterials(visualizationMaterials);
            }
        }

        /// <summary>
        /// Clone constructor
        /// </summary>
        /// <param name="src">Source from which may be cloned.</param>
        public BarNcBaseElement(BarNcBaseElement src)
            : base(src)
        {
        }

        /// <summary>
        /// Deserialization constructor
        /// </summary>
        public BarNcBaseElement(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        // ~Constructors
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Set before the base writes its data, so the serialized stream records version 3 for
            // this element.
            ObjectVersion = 3;
            base.GetObjectData(info, context);
        }

        // Properties

        /// <summary>
        /// Reference to the (sub)aectrees inside of the element - Get/Set
        /// </summary>
        public override NcNode Bough
        {
            // The Bough lives inside the bar properties rather than in a field. Reading it can
            // therefore trigger the NcBaseProperties fallback that creates properties.
            get
            {
                return NcBaseProperties.Bough;
            }
            set
            {
                // Assigning the Bough replaces the node in the properties object, so clones
                // sharing that properties object see the change too.
                NcBaseProperties.Bough = value;
            }
        }
        
        ///<summary>
        ///Initialize the internal delegates to properly handle changes, deletes etc of referenced objects
        ///</summary>
        public override void InitDelegates(TreeMutationReason reason)
        {
            // No extra delegates are registered here; the override only forwards to the base.
            base.InitDelegates(reason);
        }
        ///<summary>
        ///Prepares data for undo/redo
        ///</summary>
        public override Object GetUpdateData(TreeMutationReason reason)
        {
            // For a plain Update no undo data is kept. Every other reason returns the element
            // itself as the undo snapshot.
            if (reason == TreeMutationReason.Update)
                return null;
            return this;
        }

        /// <summary>
        /// Returns the first BarNcBaseProperties in the list, or null when the list is null or
        /// holds none. For example, a list of [material, BarNcBaseProperties A, BarNcBaseProperties
        /// B] yields A.
        /// </summary>
        private BarNcBaseProperties FindNcBaseProperties(System.Collections.IList list)
        {
            if (list == null)
                return null;
            foreach (Object obj in list)
            {
                if (obj is BarNcBaseProperties)
                    return obj as BarNcBaseProperties;
            }
            return null;
        }

        /// <summary>
        /// Only the direct clients of parentNode are visited; deeper descendants keep any AutoCNC
        /// attribute. parentNode must not be null, because Clients is read without a check.
        /// </summary>
        internal static void RemoveAutoCncAttributes(NcNode parentNode)
        {
            foreach (NcBaseNode client in parentNode.Clients)
            {
                // Attributes are looked up by the literal name AutoCNC, and only the first match
                // on each client is removed.
                NcAttribute cncAttrib = client.Attributes.Find("AutoCNC");
                if (cncAttrib != null)
                {
                    client.Attributes.Remove(cncAttrib);
                }
            }
        }

        /// <summary>
        /// Runs before dialog data is applied. It compares the incoming properties with the current
        /// ones to detect added or removed cut operations.
        /// </summary>
        protected override void OnApplyingData(ApplyingDataCancelEventArgs cancelEventArgs)
        {
            base.OnApplyingData(cancelEventArgs);

            // Only elements without a 3D preview are checked; with a preview present, the flags
            // stay untouched.
            if (NcBaseProperties.Preview3D == null)
            {
                BarNcBaseProperties newbbprop = FindNcBaseProperties(cancelEventArgs.DataObjects);
                // The old properties come from objectProps and the new ones from the event's data
                // objects. If either is missing, nothing is marked.
                BarNcBaseProperties oldbbprop = FindNcBaseProperties(objectProps);
                if (newbbprop == null || oldbbprop == null)
                    return;
                // Only the number of direct client nodes is compared. Going from 3 clients to 4
                // sets both flags on both property objects, while replacing one cut with another
                // leaves the count, and the flags, unchanged.
                if (newbbprop.Bough.Clients.Count != oldbbprop.Bough.Clients.Count)
                {
                    // zusätzliche Winkelbearbeitung -> das wäre als Manuell
                    newbbprop.SetManuelFlag(ComponentManuelFlags.BManualDefined);
                    // The flags are set on the new and on the old properties alike, so the manual
                    // status holds whichever object ends up attached to the element.
                    newbbprop.SetManuelFlag(ComponentManuelFlags.BManualDefinedCutAxis);
                    oldbbprop.SetManuelFlag(ComponentManuelFlags.BManualDefined);
                    oldbbprop.SetManuelFlag(ComponentManuelFlags.BManualDefinedCutAxis);
                }
            }
        }


        /// <summary>
        /// Materials are refreshed before any rebuild, so the new geometry and visualization take
        /// the updated material indices.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);

            var prop = GetAECProperties;
            if (prop != null)
                prop.Materials.UpdateVisuMaterials(visualizationMaterials);

            // Without dialog event data, the element is rebuilt fully, the same as for Apply.
            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                ConstructSolidGeometry();
                visualizationObject = CreateVisualizationObject();
            }
            else
            {
                switch (eventArgs.EventArgs.Reason)
                {
                case DialogChangeReason.Apply:
                {
                    // ConstructSolidGeometry disposes the old visualization object, and the new
                    // one is created from the freshly built solids.
                    ConstructSolidGeometry();
                    visualizationObject = CreateVisualizationObject();
                    break;
                }
                // A style change keeps the geometry and only copies materials and the texture
                // transform onto the existing scene nodes.
                case DialogChangeReason.Style:
                {
                    UpdateChildMaterialsMine();
                    break;
                }
                // Cancel and any other reason leave geometry and visualization as they are.
                case DialogChangeReason.Cancel:
                {
                    break;
                }
                default:
                {
                    break;
                }
                }
            }
        }

        /// <summary>
        /// Triggered whenever the AEC-IO processor has deserialized an object. References inside the bough should be resolved here.
        /// </summary>
        public override void OnReconstructReferences()
        {
            // Exceptions are logged with their stack trace only and do not propagate, so a failed
            // reconstruction leaves the element partly restored.
            try
            {
                // The base call comes first so dependent objects are notified before this element
                // changes its Bough.
                base.OnReconstructReferences(); // trigger DependencyObj-event

                var prop = GetAECProperties;
                if (prop != null)
                    prop.Materials.UpdateVisuMaterials(visualizationMaterials);

                // A deserialized Bough has no parent tree. Inserting it into a fresh NcTree gives
                // ConstructSolidGeometry a tree to build solids from, and the inserted node
                // replaces the stored one.
                if (Bough != null)
                {
                    NcTree subtree = new NcTree();
                    Bough = subtree.Root.InsertBough(Bough);
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Geometry is rebuilt after the base reconstruction, because solids are not restored from
        /// the serialized data.
        /// </summary>
        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
            ConstructSolidGeometry();
        }

        // For mutation hot spots
        public override bool IsMutableBy(Modifications modification)
        {
            // allowed modifications
            if (FlagSet.AnyFlagsSet(modification, Modifications.Move))
                return true;
            if (FlagSet.AnyFlagsSet(modification, Modifications.Move))
                return true;
            // Resize, property assignment and stretch are accepted alongside the move, orientation
            // and position checks; every other modification returns false.
            if (FlagSet.AnyFlagsSet(modification, Modifications.Resize | Modifications.AssignProperties | Modifications.AssignProperties | Modifications.Stretch))
                return true;
            if (FlagSet.AnyFlagsSet(modification, Modifications.Orientation | Modifications.Position))
                return true;
            return false;
        }

        /// <summary>
        /// Mutation hot spots are anchored at the box origin when box parameters can be derived,
        /// otherwise at the Bough matrix origin. Any exception yields the zero vector.
        /// </summary>
        public override Vector3 GetMutationOrigin(Modifications modification)
        {
            try
            {
                Matrix34 mat;
                Vector3 boxparam;
                if (GetBoxParameter(out mat, out boxparam))
                    return mat.Origin;
                else
                    return Bough.Matrix.Origin;
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
                return new Vector3(0, 0, 0);
            }
        }

        // return false to disable toggle behavior for this element
        public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
        {
            // If box parameters exist, the list is replaced by a single zero offset and toggling
            // stays enabled. Otherwise the list is left unchanged and false disables toggling.
            Matrix34 mat;
            Vector3 boxparam;
            if (GetBoxParameter(out mat, out boxparam))
            {
                toggleOffsets.Clear();
                toggleOffsets.Add(new Vector3(0, 0, 0));
                return true;
            }
            return false;
        }

        /// <summary>
        /// Draws nothing while there are no solids, so it relies on ConstructSolidGeometry having
        /// run.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            try
            {
                if (solids == null)
                    return;
                if (solids.Count < 1)
                    return;
                // Top views draw the solid faces directly. Section views draw the solid's 2D
                // representation, and every other view falls back to the base.
                if (viewMan is ViewManTopView)
                {
                    // Manual elements get a 0.25 RoyalBlue line; otherwise default line properties
                    // are used.
                    Boolean manuel = NcBaseProperties.IsManuel(ComponentManuelFlags.BManualDefined);
                    // lineproperties
                    LineProperties lineProps = null;

                    if (manuel)
                        lineProps = new LineProperties(0.25f, System.Drawing.Color.RoyalBlue);
                    else
                        lineProps = new LineProperties();

                    foreach (Solid solid in solids) // polygone
                    {
                        // Faces whose polygon has no contour are skipped. Every drawn face is
                        // visible, snappable and selectable and gets a default hatch.
                        foreach (Poly3Ex poly in solid.FacesPolys())
                        {
                            if (poly.Contours.Count >= 1)
                                viewMan.InsertPoly3Ex(this, poly, lineProps, new HatchFillProperties(), V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Snapable | V2DObjectBehaviorFlags.Selectable);
                        }
                    }
                    // The return ends the top-view case early; the section and base branches are
                    // not reached.
                    return;
                }
                else if (viewMan is ViewManSection)
                {
                    // This reads the same BManualDefined bit as the top-view case, but directly
                    // from ManuelStatus.
                    Boolean manuel = FlagSet.AnyFlagsSet(NcBaseProperties.ManuelStatus, (int)ComponentManuelFlags.BManualDefined);
                    var param = new AECEventArgs(viewMan, eAECEventArgsDescription.ProvideTopSectionLinestyle);

                    // Listeners may supply a line style through returnedData. Only a
                    // LineProperties value is used; anything else falls back to the manual or
                    // default style below.
                    AECEvents.FireOnLineStyleChangeBaseObject(this, param);

                    if (param.returnedData is LineProperties)
                    {
                        LineProperties lineProps = param.returnedData as LineProperties;
                        // default linestyle check from event
                        this.InsertSolid2DRep(viewMan, lineProps, Torvolio.CyCore.Hatchures.HatchFillProperties.Default);
                    }
                    else
                    {
                        LineProperties lineProps = null;

                        if (manuel)
                            lineProps = new LineProperties(0.25f, System.Drawing.Color.RoyalBlue);
                        else
                            lineProps = new LineProperties();

                        this.InsertSolid2DRep(viewMan, lineProps, Torvolio.CyCore.Hatchures.HatchFillProperties.Default);
                    }
                }
                else
                {
                    base.Insert2DRep(viewMan);
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Exceptions from the base 3D insertion are logged and swallowed, so one failing element
        /// does not stop the view from filling.
        /// </summary>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            try
            {
                base.Insert3DRep(viewMan);
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        // Visualization
        public override ISceneNode GetVisualizationObject()
        {
            // A hidden element gets an empty group node that carries its GUID and stays
            // selectable. LockDispose protects the node, and it replaces the cached visualization
            // object.
            if (this.IsHide == true)
            {
                IGroupNode node = SceneManager.CreateGroupNode();
                node.GUID = base.ObjectGuid;
                visualizationObject = node;
                node.Selectable = true;
                node.LockDispose = true;
                return node;
            }
            else
            {
                // The base is expected to fill visualizationObject. The method returns the field
                // rather than the base call's return value.
                base.GetVisualizationObject();
            }
            return visualizationObject;
        }
        // ~Visualization

        /// <summary>
        /// For user interaction. The corresponding view object is removed, another is created considering the bough inside(and maybe the special configurations of the element in overriders) and inserted as the new one.
        /// </summary>
        public void CreateBarNcBaseElementViewObject()
        {
            // The order matters: the old view objects are removed first, the solids are rebuilt,
            // and then the element is inserted again from the new solids.
            try
            {
                this.Document.ViewManRemove(this, true);
                ConstructSolidGeometry();
                this.Document.ViewManInsert(this, true);
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Pure pass-through; the rebuild element is whatever the base decides.
        /// </summary>
        public override object GetRebuildElement(object sender, TreeMutationReason reason)
        {
            return base.GetRebuildElement(sender, reason);
        }

        /// <summary>
        /// Every pasted copy is marked with BManualDefinedCutLargeAngle.
        /// </summary>
        public override void OnPastedObject(CopyObjectsEventArgs eventArgs)
        {
            base.OnPastedObject(eventArgs);
            SetManuel(ComponentManuelFlags.BManualDefinedCutLargeAngle);
        }

        ///<summary> Create the visualization object
        /// depending on bough and sub-boughs</summary>
        public override void ConstructSolidGeometry()
        {
            // Any exception is logged, leaving whatever solids were added before the failure.
            try
            {
                // The visualization object is disposed before the solids are cleared, so it never
                // refers to geometry that has been removed.
                if (visualizationObject != null)
                    DisposeVisualizationObject(false); // remove visu object completly
                ClearSolidGeometry();

                AECProperties prop = GetAECProperties;
                // Without properties the element ends up with no solids at all.
                if (prop == null)
                    return; // no properties initialized yet

                // The first material drives the node material; with no materials the node receives
                // -1.
                int matid = -1;
                if (prop.Materials.Count > 0)
                    matid = prop.Materials[0].VisuMaterialIndex;

                // Externally supplied results take precedence over everything below.
                if (mExternResultObjs != null)
                {
                    foreach (SolidObj obj in mExternResultObjs)
                    {
                        Solid solid = obj.mCySolid;
                        solids.Add(solid);
                    }
                    return;
                }
                // set variables for construction
                NcTree tree = Bough.GetParentTree() as NcTree;                    

                // A Bough without a parent tree is wrapped in a new NcTree, and the inserted node
                // replaces the stored Bough. This is the same step OnReconstructReferences
                // performs.
                if (tree == null)
                {
                    tree = new NcTree();
                    Bough = tree.Root.InsertBough(Bough);
                }

                // The material and both cross-section values are set on the node before
                // CreateSolids, so the generated solids use the subclass's current dimensions
                // under the parameter names WY and HZ.
                NcNode mNode = Bough;
                mNode.MaterialID = matid;
                mNode.Parameter.Set(new NcPara("WY", CrossSectionWidth, null));
                mNode.Parameter.Set(new NcPara("HZ", CrossSectionHeight, null));

                SolidObjCollection col = tree.CreateSolids(null);

                // Unless the Custom bit is set, every generated solid is added with the inverse of
                // its own matrix as texture matrix, and listeners are told about the created
                // solids.
                if (!FlagSet.AnyFlagsSet(viewTypeFlags, eViewType.Custom))
                {
                    if (col != null)
                    {
                        foreach (SolidObj polyhedron in col)
                        {
                            Solid solid = polyhedron.mCySolid;
                            solid.TextureMatrixInverted = Matrix34.Invert(polyhedron.mMatrix);
                            solids.Add(solid);
                        }
                        AECEvents.FireOnCreateBoxElement(this, new AECEventArgs(col));
                    }
                }
                // The Axial bit adds a thin cylinder along the box length, independently of the
                // Custom bit.
                if (FlagSet.AnyFlagsSet(viewTypeFlags, eViewType.Axial))
                {
                    Matrix34 mat = null;
                    Vector3 boxSize = null;
                    GetBoxParameter(out mat, out boxSize);
                    
                    double minSize = Util.Min(CrossSectionWidth, CrossSectionHeight);
                    // The radius is the smaller of 0.01 and a third of the smaller cross-section
                    // side. With a 0.12 by 0.08 section, 0.08/3 ≈ 0.027, so the radius is 0.01;
                    // with a 0.02 side it becomes about 0.0067.
                    double radius = Util.Min(0.01, minSize/3.0);
                    Solid cyl = new Solid();
                    // The cylinder is 0.02 longer than the box and is shifted -0.01 along its
                    // local z before the rotation about y and the box transform. A box length of
                    // 2.0 gives a cylinder of length 2.02.
                    cyl.Cylinder(radius, boxSize.x + 0.02);
                    cyl.Translate(0.0, 0.0, -0.01);
                    cyl.Rotate(0, -Math.PI / 2.0, 0);
                    cyl.Transform(new Matrix4(mat));
                    solids.Add(cyl);
                }

                // Runs last so that difference elements are subtracted from the complete solid
                // set, including the axis cylinder.
                NcElementUtils.SubtractDiffElements(this);
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// determine which flags are Manuel
        /// </summary>
        public bool IsManuel(ComponentManuelFlags flag)
        {
            // Only the first ComponentBaseProperties in Properties is checked. Missing properties
            // or any exception give false.
            try
            {
                ComponentBaseProperties tprop = null;
                foreach (object o in base.Properties)
                {
                    tprop = o as ComponentBaseProperties;
                    if (tprop != null)
                        break;
                }
                if (tprop == null)
                    return false;
                // The flag is tested by bitwise AND, so a combined flag value is true when any of
                // its bits is set.
                if ((tprop.ManuelStatus & (Int64)flag) != 0)
                    return true;
                return false;
            }
            catch
            {
                return false;
            }
        }

    	/// <summary>
    	/// Derives the box from a working-plan page, but only when the Bough's first solid is a
    	/// SolidBrick. On success matrix and boxSize are overwritten; on failure they are left as
    	/// passed in.
    	/// </summary>
    	bool ObtainBoxAxis(ref Matrix34 matrix, ref Vector3 boxSize)
        {
            try
            {
                // An empty Solids list throws here; the exception is logged and handled as false.
                if (!(Bough.Solids[0] is SolidBrick))
                    return false;

                NcPage page = new NcPage(Bough, eRefPageTyp.WorkingPlan, true);
                matrix = page.matrix;
                boxSize = new Vector3(page.sizeX, page.sizeY, page.sizeZ);
                return true;
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// Both outputs start null. The brick page is tried first; otherwise the box is the cloned
        /// Bough matrix with length LX and the cross-section width and height.
        /// </summary>
        public bool GetBoxParameter(out Matrix34 matrix, out Vector3 boxSize)
        {
            matrix = null;
            boxSize = null;
            try
            {
                var ret = ObtainBoxAxis(ref matrix, ref boxSize);
                if (ret == true)
                    return true;

                // The matrix is cloned so that callers can change it without moving the Bough.
                matrix = (Bough.Matrix.Clone()) as Matrix34;
                boxSize = new Vector3(Bough.GetParaDouble("LX"), CrossSectionWidth, CrossSectionHeight);
                return (matrix != null);
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// onBegin is only written when true is returned; it stays unchanged if the box cannot be
        /// derived or refPoint is null.
        /// </summary>
        public bool GetBoxParameter(out Matrix34 matrix, out Vector3 boxSize, Vector3 refPoint, ref bool onBegin)
        {
            // onBegin wahr wenn matrix.Origin das nächste an refPoint.
            // onBegin falsch wenn matrix.End() das nächste an refPoint.
            // Gibt false zurück wenn GetBoxParameter fehlschlägt oder wenn refPoint ein nullpoiner ist.
            if (!GetBoxParameter(out matrix, out boxSize))
                return false;
            if (refPoint == null)
                return false;

            // Distances to the box start and to the point boxSize.x along the matrix are compared.
            // With start (0,0,0), length 3 and refPoint (2.5,0,0), d1 = 2.5 and d2 = 0.5, so
            // onBegin becomes false. Equal distances also give false.
            double d1 = refPoint.GetDistanceTo(matrix.Origin);
            double d2 = refPoint.GetDistanceTo(matrix.MultPointX(boxSize.x));
            onBegin = (d1 < d2);

            return true;
        }

        /// <summary>
        /// Returns the local box extent as end minus origin, but only for Bough types 10000 to
        /// 11000 inclusive. Other types, a failed box query or any exception give null.
        /// </summary>
        public Vector3 GetBBoxSize()
        {
            try
            {
                NcNode bough = Bough;
                if (bough.Typ >= 10000 &&
                    bough.Typ <= 11000)
                {
                    Vector3 orig = null;
                    Vector3 endp = null;
                    Matrix34 mat = null;
                    // The first argument is true exactly when the Bough has no SolidObject.
                    if (bough.BeamGetLocalBox((bough.SolidObject == null ? true : false), ref orig, ref endp, ref mat))
                        return endp - orig;
                }
                return null;
            }
            catch
            {
                return null;
            }
        }
       
        // determine cnc operation
        public List<NcNode> GetCncOperationList()
        {
            try
            {
                List<NcNode> nodes = new List<NcNode>();
                foreach (NcNode n in Bough.Clients)
                {
                    if (n.Typ >= 0 && n.Typ <= 9999) // typ of a parametric cut operation
                        nodes.Add(n);
                }
                return nodes;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Versetzt die Achse der Rest-Körper bzw. Steckers an den im übergebenen
        /// Parameter angegebenen Referenzpunkt. Es wird nur der erste Körper
        /// (Index = 0) bearbeitet. Ausnahme8 es handelt sich um zylindrische
        /// Tools (Elliptische Schraubbohrung).
        /// </summary>
        public static bool MoveAxis(NcNode node, int refPoint)
        {
            // Only the first solid is moved, tried as SolidBrick, then SolidPolyAlongSpline, then
            // SolidCylinder. Other solid types return false without changes.
            try
            {
                NcBaseSolid solid = node.Solids[0] as SolidBrick;
                if (solid == null)
                {
                    solid = node.Solids[0] as SolidPolyAlongSpline;
                }
                if (solid == null)
                {
                    solid = node.Solids[0] as SolidCylinder;
                }
                if (solid != null)
                {
                    // Existing movements are cleared, so each call replaces the previous axis
                    // offset instead of stacking on it.
                    solid.Movements.Clear();
                    // Each known refPoint adds one translation built from the FabricationHeight,
                    // FabricationWidth, FabricationAxisDelta and FabricationAxisUp expressions.
                    // Cases 5, 1 and 2 differ only in the delta term, 7, 4 and 3 add the up term,
                    // and 8, 6 and 0 use FabricationHeight twice. Any other refPoint leaves the
                    // solid with no movement.
                    switch (refPoint)
                    {
                        case 5:
                            int t = solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)", "-(FabricationWidth/2)");
                            break;
                        case 1:
                            solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)-FabricationAxisDelta", "-(FabricationWidth/2)");
                            break;
                        case 2:
                            solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)+FabricationAxisDelta", "-(FabricationWidth/2)");
                            break;
                        case 7:
                            solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)", "-(FabricationWidth/2)+FabricationAxisUp");
                            break;
                        case 4:
                            solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)-FabricationAxisDelta", "-(FabricationWidth/2)+FabricationAxisUp");
                            break;
                        case 3:
                            solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)+FabricationAxisDelta", "-(FabricationWidth/2)+FabricationAxisUp");
                            break;
                        case 8:
                            solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)-FabricationAxisDelta", "-(FabricationHeight/2)");
                            break;
                        case 6:
                            int t2 = solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)+FabricationAxisDelta", "-(FabricationHeight/2)");
                            break;
                        case 0:
                            int t1 = solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)", "-(FabricationHeight/2)");
                            break;
                    }
                    // Movements and parameters are recomputed even when no translation was added,
                    // and true is returned whatever this call reports.
                    bool succ = node.ComputeMovementsAndParameter();
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception ex)
            {
                // The static method has no element, so it logs with a null sender.
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// moves the bough axis to one of the reference points and update all cncoordinates that refer
        /// to points on the axis
        /// </summary>
        public bool MoveAxis(int refPoint)
        {
            // On success the geometry is rebuilt from the moved node and the element is marked
            // manually defined; on failure neither happens.
            if(MoveAxis(Bough, refPoint))
            {
                ConstructSolidGeometry();
                SetManuel(ComponentManuelFlags.BManualDefined);
                return true;
            }
            return false;
        }
        
        // Helper methods
        public Matrix34 GetMatrixFromAxis (Vector3 axP1, Vector3 axP2) 
        {			
            // Thin wrapper; no validation of the two points is done here.
            return Matrix34.FromTwoPoints(axP1, axP2);
        }


        // Enable/Disable manual mode
        public virtual Boolean IsManualPossible { get {
            // While ManualOverride is false, the result follows the BManualDefined flag. Setting
            // it to true forces true, and setting it back to false restores the flag-based result.
            if (ManualOverride == false)
            {
                if (IsManuel(ComponentManuelFlags.BManualDefined))
                    return true;
                return false;
            }
            return ManualOverride;
        } set
              {
                  ManualOverride = value;
              } }
        // ~Properties

        // Additional Properties

        public BarNcBaseProperties NcBaseProperties
        {
            get
            {
                // The first property is checked first as a fast path, then the whole list is
                // scanned for any BarNcBaseProperties.
                BarNcBaseProperties prop = base.Properties.Count > 0 ? base.Properties[0] as BarNcBaseProperties : null;
                if (prop != null)
                    return prop;

                foreach (object o in base.Properties)
                {
                    prop = o as BarNcBaseProperties;
                    if (prop != null)
                        return prop;
                }

                // If none is found, a default BarBaseProperties for this element's type is created
                // and added. The getter therefore changes Properties, and later calls return the
                // same object.
                Logging.Log(this, "Grrr", LoggingType.Warning);
                prop = new BarBaseProperties(this.GetType(),0,true);
                base.Properties.Add(prop);
                return prop;
            }
        }

        /// <summary>
        /// The common properties of all bar properties as interface.
        /// </summary>
        public IBarNcBaseProperties IBarNcBaseProperties
        {
            get
            {
                // Unlike NcBaseProperties, this looks in objectProps, creates nothing and may
                // return null.
                var prop = objectProps.GetTypedObject(typeof (BarNcBaseProperties));
                return prop as IBarNcBaseProperties;
            }
        }

        /// <summary>
        /// Delegator for universal (extrusion) tool
        /// </summary>
        public Tool Tool3D
        {
            get { return universalTool3D; }
        }

        // ~Additional Properties

        // Overrides
        public override string ItemDescription
        {
            get
            {
                // Width and height are multiplied by 100 and rounded to whole numbers. With name
                // B, width 0.12 and height 0.2 the text is "B 12/20".
                return NcBaseProperties.Name + " " + string.Format("{0:0}", NcBaseProperties.Width * 100) + "/" + string.Format("{0:0}", NcBaseProperties.Height * 100);
            }
        }

        /// <summary>
        /// The subclass supplies both cross-section sizes; they feed the node parameters, the
        /// LX-based box and the axis cylinder radius.
        /// </summary>
        public abstract double CrossSectionHeight
        {
            get;
        }

        public abstract double CrossSectionWidth
        {
            get;
        }
        // ~Overrides
        #region Verarbeitung Aktualisierung Würfel

        private void UpdateChildMaterialsMine()
        {
            // Without a visualization object there is nothing to update; no visualization is
            // created here.
            var vis = visualizationObject;
            if (vis == null)
                return;
            UpdateChildMaterialsMine(vis);
        }

        /// <summary>
        /// Walks the scene graph depth-first. Nodes whose material index is negative or beyond the
        /// visualization material list are left alone, but their children are still visited.
        /// </summary>
        private void UpdateChildMaterialsMine(ISceneNode node)
        {
            try
            {
                if (node == null)
                    return;
                if (node.SolidMaterialIndex >= 0 && node.SolidMaterialIndex < visualizationMaterials.Count)
                {
                    // Material values are copied into the existing node material instead of
                    // replacing it, and the texture transform comes from the bar properties.
                    node.Material.CopyFrom(visualizationMaterials[node.SolidMaterialIndex], false);
                    node.TextureTransform.CopyValuesFrom(NcBaseProperties.TextureTransform);
                }

                for (int i = 0; i < node.ChildCount; i++)
                    UpdateChildMaterialsMine(node.GetChild(i));
            }
            catch (Exception e)
            {
                // An exception stops the walk for the rest of that subtree only; the parent's loop
                // continues with its next child.
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        #endregion
    }
}
