/*
 * Represents a boundary slab in a 3D thermal detail, building its solid through the slab base
 * class and finding its boundary and slab settings by type among objectProps. Three face lists,
 * which other code assigns through the internal setters, line up with the directions 0, 1 and 2,
 * and each direction is paired with the entry BoundProps.GetData(dir). The static CreateMesh turns
 * macro-mesh surfaces of the parent detail into one coloured geometry node, shrinking each polygon
 * about its centroid and lifting it off the surface. CreateFacesMesh and Create both feed surfaces
 * into this kind of mesh building, and modification events dispose the cached visual and rebuild
 * or re-place the element.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Collections;
using Brivelin.PrilaZo.Attributes;
using Brivelin.PrilaZo.ListLabel;

using Brivelin.CyCore;
using Brivelin.CyCore.BaseObject;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Collections.ViewMaps;

using Brivelin.CyAEC.Macros;
using Brivelin.CyAEC.Elements;
using Brivelin.CyAEC.BaseObject;

using Brivelin.CyGUI.Forms.PropertysDialog;

using Brivelin.AECPlus.BaseObject;
using Brivelin.AECPlus.Elements.Common;

using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;
using Brivelin.CyVisu.Collections;

using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Collections;

using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Helpers;

using Brivelin.BridaRen;
using Brivelin.BridaRen.Data;
using Brivelin.BridaRen.Macros;
using Brivelin.BridaRen.Elements;

using Brivelin.BridaRen.Elements.M2D;

using Brivelin.CyGUI.Public.ToolBars;

using DortaRo.Elements.SlabElements;

using System.Drawing;

using Brivelin.PrilaZo.Exceptions;

using Brivelin.PlugIns.PsiTherm3D.Mesh;
using Brivelin.PlugIns.PsiTherm3D.Essentials;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Brivelin.PlugIns.PsiTherm3D.Boundarys;
using Brivelin.PlugIns.PsiTherm3D.ExploreOperations;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Text;
using Brivelin.PlugIns.PsiTherm3D.Macros;
using Brivelin.PlugIns.PsiTherm3D.OperationSystems;

using NineRays.Obfuscator;

namespace Brivelin.PlugIns.PsiTherm3D.Elements3D.Boundarys   //-888
{
    /// <summary>
    /// The serialization constructor and GetObjectData below pair with this attribute;
    /// GetObjectData only delegates to the base, so no field declared in this class is written by
    /// it.
    /// </summary>
    [Serializable]
    [NotObfuscate]
    //=========================================================================
    class BoundarySlabElement   //-888
        : SlabNcBaseElement
        , ITextureable   //-888
    {
        //---------------------------------------------------------------------
        private FaceList facesHori;   //-888
        /// <summary>
        /// Together with facesHori these lists hold the faces for directions 0, 1 and 2. They are
        /// only filled through the internal setters; a null list means that direction has no faces,
        /// and GetFaces, CreateFacesMesh and GetFaceDLList each handle that case (by returning
        /// null, producing no node or skipping the list).
        /// </summary>
        private FaceList facesDown;   //-888
        private FaceList facesUp__;   //-888

        //---------------------------------------------------------------------
        private BaseList<MacroSolidSurface> meshBoundaryList;   //-888
        //71@//70
        public BoundarySlabElement(Document doc, BoundarySlabProperties prop)   //-888
            : base(doc, prop, true)   //-888
        {
            // This is the only constructor here that builds the solid at once; the others leave
            // geometry to a later ConstructSolidGeometry call.
            ConstructSolidGeometry();   //-888
        }

        //71@//70
        public BoundarySlabElement(Document doc, BoundarySlabProperties prop, bool del)   //-888
            : base(doc, prop, del)   //-888
        {
        }

        //71@//70
        public BoundarySlabElement(Document doc)   //-888
            : base(doc, null, true)   //-888
        {
        }

        //71@//70
        public BoundarySlabElement(BoundarySlabElement obj)   //-888
            : base(obj)   //-888
        {
        }

        //71@//70
        public BoundarySlabElement(Document doc, Matrix34 m34, Poly2 ply, BoundarySlabProperties prop)   //-888
            : base(doc, prop, true)   //-888
        {
            // Builds the slab from a fresh NcTree: the polygon ply is placed by m34 and extruded
            // along +Z by prop.Thickness, and the node is named from BoundProps, so a boundary
            // properties object must already be in objectProps here.
            NcTree tree = new NcTree();   //-888
            Bough = tree.Root.CreateSlabNode(true, BoundProps.Name, m34, ply, new Vector3(0, 0, 1),
                                             prop.Thickness, 1);
        }

        //71@//70
        public BoundarySlabElement(SerializationInfo info, StreamingContext context)   //-888
            : base(info, context)   //-888
        {
        }  //-888

        /// <summary>
        /// Surfaces drawn by Create; when this is null or empty, Create returns null instead of a
        /// scene node.
        /// </summary>
        public BaseList<MacroSolidSurface> MeshBoundaryList
        {
            get { return meshBoundaryList; }
            set { this.meshBoundaryList = value; }
        }

        internal FaceList FacesHori   //-888
        {
            get { return facesHori; }
            set { this.facesHori = value; }
        }

        internal FaceList FacesDown   //-888
        {
            get { return facesDown; }
            set { this.facesDown = value; }
        }

        internal FaceList FacesUp__   //-888
        {
            get { return facesUp__; }
            set { this.facesUp__ = value; }
        }

        /// <summary>
        /// Used for serilization
        /// </summary>
        //204//202
        public override void GetObjectData(SerializationInfo info, StreamingContext context)   //-888
        {
            base.GetObjectData(info, context);
        }  //-888

        //75*//74*//73*//72*
        //71@//70
        //204//202
        //267//264
        [AssignablePropertyAttribute(typeof (ResourceHelper), "strBoundaryPlural", AssignablePropertyType.ReadOnly)]   //-888
        public BoundaryPropertries3D BoundProps   //-888
        {
            get
            {
                // Returns the first BoundaryPropertries3D found in objectProps, scanning in list
                // order, or null when there is none; most members below call this on every access
                // rather than caching it.
                foreach (object op in objectProps)   //-888
                {
                    if (op is BoundaryPropertries3D)   //-888
                        return op as BoundaryPropertries3D;   //-888
                }
                return null;   //-888
            }
        }  //-888

        //71@//70
        public BoundarySlabProperties SlabProps   //-888
        {
            get
            {
                // Same scan as BoundProps but for BoundarySlabProperties; TextureTransform reads
                // SlabProperties from the base, not this property.
                foreach (object op in objectProps)   //-888
                {
                    if (op is BoundarySlabProperties)   //-888
                        return op as BoundarySlabProperties;   //-888
                }
                return null;   //-888
            }
        }  //-888

        //204//202
        //267//264
        public override Transform3D TextureTransform   //-888
        {
            get { return this.SlabProperties.TextureTransform; }
        }

        //37%//36%
        //254//252
        //254//252
        //326//324
        //326//324
        //326//324
        public PsiDetail3DElement ParentDetail   //-888
        {
            // Null whenever Parent is not a PsiDetail3DElement; UpdateModified, CreateFacesMesh
            // and Create read the parent's matrix or DataMacroMesh through it.
            get { return Parent as PsiDetail3DElement; }
        }

        //75*//74*//73*//72*
        //71@//70
        //204//202
        //267//264
        public override object Clone()   //-888
        {
            // Clone gives the copy a new objectGuid so it is a separate object, while CloneUndo
            // keeps the copy constructor's state untouched for undo.
            BoundarySlabElement e = new BoundarySlabElement(this);   //-888
            e.objectGuid = System.Guid.NewGuid();   //-888
            return e;   //-888
        }  //-888

        //75*//74*//73*//72*
        //71@//70
        //204//202
        public override object CloneUndo()   //-888
        {
            return new BoundarySlabElement(this);   //-888
        }

        //204//202
        //382//378
        //394//391
        //400//396
        //404//400
        public override string GetTypeName(TypeNameCase nameCase)   //-888
        {
            // Each named case reads its own resource key; any other TypeNameCase value falls back
            // to the default-case string.
            switch (nameCase)
            {
                case TypeNameCase.DefaultCase:   //-888
                    return ResourceHelper.GetString("IDS_NAME_SINGLE_BOUNDARY"); //-888
                case TypeNameCase.CapitalCase:   //-888
                    return ResourceHelper.GetString("IDS_NAME_SINGLE_BOUNDARY_1"); //-888
                case TypeNameCase.PluralCase:   //-888
                    return ResourceHelper.GetString("IDS_NAME_SINGLE_BOUNDARY_2");//-888
            }

            return ResourceHelper.GetString("IDS_NAME_SINGLE_BOUNDARY");   //-888
        }

        public Boundary4108Entry[] GetEntries()
        {
            try
            {
                // Any exception, for example from a missing BoundProps, yields a one-element array
                // holding a default entry instead of propagating.
                return BoundProps.GetData();
            }
            catch
            {
                return new Boundary4108Entry[] { new Boundary4108Entry() };
            }
        }

        public BoundaryType BoundType
        {
            get
            {
                try
                {
                    // Falls back to adiabat when the boundary properties cannot be read.
                    return this.BoundProps.BoundType;
                }
                catch
                {
                    return BoundaryType.adiabat;
                }
            }
        }

        public System.Drawing.Color BoundColor
        {
            get
            {
                try
                {
                    // Falls back to white when the boundary properties cannot be read.
                    return this.BoundProps.BoundColor;
                }
                catch
                {
                    return System.Drawing.Color.White;
                }
            }
        }

        /// <summary>
        /// Matches the directions 0, 1 and 2 used by GetFaces, GetEntry and the face lists.
        /// </summary>
        public int CntFacesDirections { get { return 3; } }

        public object GetFaces(int dir)
        {
            // Only 0 and 1 are tested; every other value, including negative numbers or values
            // above 2, returns facesUp__.
            if (dir == 0)
                return facesHori;
            if (dir == 1)
                return facesDown;
            return facesUp__;
        }

        public Boundary4108Entry GetEntry(int dir)
        {
            // Unlike GetEntries there is no fallback here, so a missing BoundProps or a failing
            // GetData raises to the caller.
            return this.BoundProps.GetData(dir);
        }

        //55&//54& ?
        //254//252
        //254//252
        //254//252
        //326//324
        //326//324
        //326//324
        //326//324
        //326//324
        //326//324
        //326//324
        //326//324
        //326//324
        /// <summary>
        /// Override the method from AEC to return mutable change support
        /// </summary>
        /// <param name="modification">Modifications type</param>
        public override bool IsMutableBy(Modifications modification)   //-888
        {
            // Answers true as soon as any of the Geometric, BuildData, BuildModel, SizeProperty or
            // Visual flags is present; for example Visual combined with an unlisted flag still
            // returns true, and only modifications outside these flags give false.
            if (FlagSet.AnyFlagsSet(modification, Modifications.Geometric))   //-888
                return true;   //-888

            if (FlagSet.AnyFlagsSet(modification,
                                    Modifications.BuildData | Modifications.BuildModel | Modifications.SizeProperty))   //-888
                return true;   //-888

            if (FlagSet.AnyFlagsSet(modification, Modifications.Visual))   //-888
                return true;   //-888

            return false;   //-888
        }  //-888

        public override void ConstructSolidGeometry()   //-888
        {
            try
            {
                // The cached visual is dropped before rebuilding so the next
                // GetVisualizationObject builds it from the new solid; any exception is logged
                // with its stack trace and swallowed, leaving the caller to continue.
                if (visualizationObject != null)   //-888
                    DisposeVisualizationObject(false);   //-888

                base.ConstructSolidGeometry();   //-888
            }
            catch (Exception ex)   //-888
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Assert);   //-888
            }
        }

        //55&//54&
        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)   //-888
        {
            // Forwards unchanged; no notification is handled in this class.
            base.OnBaseObjectNotification(eventArgs);   //-888
        }

        //304//300
        //304//301
        //304//301
        //304//301
        //304//301
        //304//301
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        //304//306
        public override bool SaveToSymbolFile   //-888
        {
            // Every instance reports false here.
            get { return false; }   //-888
        }

        //19%//18%
        //28%//27%
        //31%//30%
        //37%//36%
        //254//252
        //254//252
        public override void UpdateModified(BaseObjectEventArgs eventArgs)   //-888
        {
            try   //-888
            {
                // Only events whose sender is a BoundarySlabElement are handled; other senders go
                // straight to the base call at the end.
                if (eventArgs.Sender is BoundarySlabElement)   //-888
                {
                    switch (eventArgs.Description)   //-888
                    {
                        case BaseObjectEventDescription.ModifyTransform:   //-888
                            if (visualizationObject != null)   //-888
                                DisposeVisualizationObject(false);   //-888
                            // A transform change needs no new solid, only a fresh visual and
                            // re-initialised object matrices in the parent detail; a null
                            // ParentDetail throws here and is caught and logged below.
                            this.ParentDetail.InitializeObjectsMatrix(false);   //-888
                            break;   //-888
                        case BaseObjectEventDescription.ModifyGeometry:   //-888
                            if (visualizationObject != null)   //-888
                                DisposeVisualizationObject(false);   //-888
                            ConstructSolidGeometry();   //-888
                            // Removing and then re-inserting the element makes the view manager
                            // register it again with the rebuilt solid; the removal must come
                            // first so the element is not inserted twice.
                            this.Document.ViewManRemove(this, true);   //-888
                            this.Document.ViewManInsert(this, true);   //-888
                            break;   //-888
                    }   //-888
                }   //-888
            }   //-888
            catch (Exception ex)   //-888
            {   //-888
                Logging.Log(this, ex.StackTrace, LoggingType.Assert);   //-888
            }   //-888
            
            // Called outside the try block, so the base update runs even when handling above
            // failed.
            base.UpdateModified(eventArgs);   //-888
        }   //-888

        /// <summary>
        /// Builds a single non-selectable, non-snapping geometry node: each MacroSolidSurface
        /// becomes one face whose vertices are macroMesh coords picked by its indexList, and tag is
        /// stored on the node. On any exception it logs and returns null.
        /// </summary>
        internal static ISceneNode CreateMesh(//-888-pub
            IMaterialList visualizationMaterials, MacroMesh macroMesh, List<MacroSolidSurface> meshBoundaries, 
            System.Drawing.Color boundColor, double scaleSurfaceOfPipeMesh, object tag)   //-888
        {
            try
            {
                // Guarantees an entry at index 0 by supplying a new list with one base material
                // when none is given.
                if (visualizationMaterials == null || visualizationMaterials.Count <= 0)                
                {
                    visualizationMaterials = new MaterialList();   //-888
                    int i = visualizationMaterials.Add(SceneManager.CreateBaseMaterial());   //-888
                }

                // The settings below go to the result of Clone(false), not to
                // visualizationMaterials[0] itself, and give a two-sided, opaque, untextured
                // material tinted with boundColor.
                IMaterial cloth = visualizationMaterials[0].Clone(false);
                cloth.Transparency = 0;
                cloth.TwoSided = true;
                cloth.DiffuseIntensity = 0.9;
                cloth.SpecularIntensity = 0.2;
                cloth.BaseTexture = null;
                cloth.SetBaseColor(boundColor);
                cloth.SetSpecularColor(boundColor);

                IGeometryNode[] geoms = new IGeometryNode[1];
                for (int j = 0; j < 1; j++)   //-888
                {
                    geoms[j] = SceneManager.CreateGeometryNode();
                    geoms[j].Material = cloth;
                    geoms[j].SolidMaterialIndex = 0;
                    geoms[j].Tag = tag;
                    geoms[j].Selectable = false;
                    geoms[j].SnapTarget = false;
                    geoms[j].SnapSource = false;
                }

                IGeometryNode geom = geoms[0];
                int cot = 0;
                foreach (MacroSolidSurface ss in meshBoundaries)   //-888
                {
                    // Counts before testing, so at most 100000 surfaces are added; the 100001st
                    // ends the loop.
                    if (++cot > 100000)   //-888
                        break;

                    // With a factor of exactly 1 no projection is done and each vertex keeps its
                    // world coordinates, with x and y reused as texture coordinates.
                    if (scaleSurfaceOfPipeMesh != 1)   //-888
                    {
                        Plane pln = ss.GetPlane(macroMesh);   //-888
                        if (pln != null)   //-888
                        {
                            // Compute the inverse transformation matrix 
                            Matrix34 m34 = pln.CreateInverseMatrix().GetMatrix34();   //-888
                            Poly2 ply2 = new Poly2();   //-888
                            foreach (int id in ss.indexList)   //-888
                            {
                                // m34 maps world points into the surface plane's 2D UV system, so
                                // ply2 is the surface as a flat polygon.
                                int pt = ply2.Points.Add(m34.MultPointUV((macroMesh.coords[id].coord))); ;   //-888
                            }
                            // translate polygon to origin, scale them and translate back
                            Vector2 vorg = ply2.GetCentroid();   //-888
                            // Scaling about the centroid keeps the polygon in place: a unit square
                            // from (0,0) to (1,1) with factor 0.9 has centroid (0.5,0.5) and
                            // becomes (0.05,0.05) to (0.95,0.95).
                            ply2.Translate(-vorg.x, -vorg.y);   //-888
                            ply2.Scale(scaleSurfaceOfPipeMesh, scaleSurfaceOfPipeMesh);   //-888
                            ply2.Translate(vorg.x, vorg.y);   //-888

                            // Each vertex is moved 0.002 along the plane normal, so the face lies
                            // just off the mesh surface on the normal side.
                            Vector3 pos = pln.Normal * 0.002;   //-888
                            // After inversion m34 maps plane points (u, v, 0) back to world space;
                            // the 2D point is also passed as the vertex texture coordinate.
                            m34.Invert();   //-888
                            foreach (Vector2 pt in ply2.Points)   //-888
                            {
                                geom.AddVertex(m34.MultPoint(pt.x, pt.y, 0) + pos, pt);   //-888
                            }
                            //-888-0.75-scaleSurfaceOfPipeMesh
                            geom.AddFace();   //-888
                        }
                        else   //-888
                        {
                            // Without a plane the surface cannot be flattened, so it is added
                            // unscaled from its raw coordinates.
                            foreach (int id in ss.indexList)   //-888
                            {
                                Vector3 coo = macroMesh.coords[id].coord;   //-888
                                geom.AddVertex(coo.x, coo.y, coo.z, coo.x, coo.y);   //-888
                            }

                            geom.AddFace();   //-888
                        }
                    }
                    else   //-888
                    {
                        foreach (int id in ss.indexList)   //-888
                        {
                            Vector3 coo = macroMesh.coords[id].coord;   //-888
                            geom.AddVertex(coo.x, coo.y, coo.z, coo.x, coo.y);   //-888
                        }

                        geom.AddFace();   //-888
                    }
                }

                ISceneNode tot = null;   //-888
                // geoms was built with one slot, so the result here is that single geometry node.
                if (geoms.Length == 1)   //-888
                {   //-888
                    tot = geoms[0];   //-888
                }   //-888
                else   //-888
                {   //-888
                    tot = SceneManager.CreateGroupNode();   //-888
                    for (int i = 0; i < visualizationMaterials.Count; i++)   //-888
                    {   //-888
                        if (geoms[i] != null)   //-888
                        {   //-888
                            int chandx = tot.AddChild(geoms[i]);   //-888
                        }   //-888
                    }   //-888
                }   //-888

                return tot;
            }
            catch (Exception ex)   //-888
            {
                // Logged without an owning object; the null return reaches callers such as
                // CreateFacesMesh, which pass it on.
                Logging.Log(null, ex.StackTrace, LoggingType.Assert);
                return null;   //-888
            }
        }

        /// <summary>
        /// Returns null for a missing list, a list without surfaces, or a type that does not match
        /// the flag: with fRadiation true only adiabat entries are drawn, with false only
        /// non-adiabat ones. The entry supplies the colour and is stored as the node tag.
        /// </summary>
        private ISceneNode CreateFacesMesh(bool fRadiation, IMaterialList visualizationMaterials,
                         FaceList facesOrt, Boundary4108Entry ent,
                         double scaleSurfaceOfPipeMesh)   //-888
        {
            if (facesOrt == null)   //-888
                return null;   //-888

            if (facesOrt.Surfaces == null || facesOrt.Surfaces.Count < 1)   //-888
                return null;   //-888

            if (fRadiation && ent.type != BoundaryType.adiabat)   //-888
                return null;   //-888

            if (!fRadiation && ent.type == BoundaryType.adiabat)   //-888
                return null;   //-888

            // ParentDetail must be a PsiDetail3DElement here, since its DataMacroMesh supplies the
            // coordinates for the surface indexes.
            return CreateMesh(
                        visualizationMaterials,
                        ParentDetail.DataMacroMesh,
                        facesOrt.Surfaces,
                        ent.color,
                        scaleSurfaceOfPipeMesh,
                        ent);   //-888
        }

        /// <summary>
        /// Pairs each direction's face list with BoundProps.GetData(dir) and keeps only non-null
        /// nodes, so the list holds zero to three nodes in direction order and a position no longer
        /// tells the direction. Exceptions from BoundProps are not caught here.
        /// </summary>
        public List<ISceneNode> CreateFacesMesh(bool fRadiation, IMaterialList visualizationMaterials, double scaleSurfaceOfPipeMesh)   //-888
        {
            List<ISceneNode> retList = new List<ISceneNode>();

            ISceneNode nd;
            nd = CreateFacesMesh(fRadiation, visualizationMaterials,
                         FacesHori, BoundProps.GetData(0),
                         scaleSurfaceOfPipeMesh);
            if (nd != null)
                retList.Add(nd);

            nd = CreateFacesMesh(fRadiation, visualizationMaterials,
                         FacesDown, BoundProps.GetData(1),
                         scaleSurfaceOfPipeMesh);
            if (nd != null)
                retList.Add(nd);

            nd = CreateFacesMesh(fRadiation, visualizationMaterials,
                         FacesUp__, BoundProps.GetData(2),
                         scaleSurfaceOfPipeMesh);
            if (nd != null)
                retList.Add(nd);

            return retList;
        }

        /// <summary>
        /// Draws MeshBoundaryList with a fixed shrink factor of 0.9 and an untinted, fully diffuse
        /// material, projecting whenever a plane exists. Any exception returns an empty geometry
        /// node rather than null.
        /// </summary>
        internal ISceneNode Create(IMaterialList visualizationMaterials)
        {
            try   //-888
            {
                if (this.meshBoundaryList == null   //-888
                    || this.meshBoundaryList.Count < 1)   //-888
                    return null;   //-888

                ISceneNode retSceneNode = SceneManager.CreateGeometryNode();   //-888

                if (visualizationMaterials == null || visualizationMaterials.Count <= 0)
                {
                    visualizationMaterials = new MaterialList();   //-888
                    int i = visualizationMaterials.Add(SceneManager.CreateBaseMaterial());   //-888
                }

                IMaterial cloth = visualizationMaterials[0].Clone(false);
                cloth.Transparency = 0;   //-888
                cloth.TwoSided = true;   //-888
                cloth.DiffuseIntensity = 1;   //-888
                cloth.SpecularIntensity = 0;   //-888
                cloth.BaseTexture = null;   //-888

                // One node is made per material, each with its own SolidMaterialIndex but the same
                // cloned material.
                IGeometryNode[] geoms = new IGeometryNode[visualizationMaterials.Count];
                for (int j = 0; j < visualizationMaterials.Count; j++)   //-888
                {
                    geoms[j] = SceneManager.CreateGeometryNode();
                    geoms[j].Material = cloth;
                    geoms[j].SolidMaterialIndex = j;
                }

                // Every surface's face is added to the first node only; the other nodes stay
                // empty.
                IGeometryNode geom = geoms[0];
                MacroMesh macroMesh = ParentDetail.DataMacroMesh;
                int cot = 0;
                foreach (MacroSolidSurface ss in MeshBoundaryList)   //-888
                {
                    // Caps the work at 100000 surfaces in the same way as CreateMesh.
                    if (++cot > 100000)
                    {
                        break;
                    }

                    Plane pln = ss.GetPlane(macroMesh);
                    if (pln != null)
                    {
                        // Compute the inverse transformation matrix 
                        Matrix34 m34 = pln.CreateInverseMatrix().GetMatrix34();
                        Poly2 ply2 = new Poly2();
                        foreach (int id in ss.indexList)
                        {
                            int pt = ply2.Points.Add(m34.MultPointUV((macroMesh.coords[id].coord))); ;
                        }
                        // translate polygon to origin, scale them and translate back
                        Vector2 vorg = ply2.GetCentroid();
                        // Same centroid shrink as in CreateMesh, with the factor fixed at 0.9.
                        ply2.Translate(-vorg.x, -vorg.y);
                        ply2.Scale(0.9, 0.9);
                        ply2.Translate(vorg.x, vorg.y);

                        // Lifts each vertex 0.002 along the plane normal before m34 is inverted to
                        // map plane points back to world space.
                        Vector3 pos = pln.Normal * 0.002;
                        m34.Invert();
                        foreach (Vector2 pt in ply2.Points)
                        {
                            geom.AddVertex(m34.MultPoint(pt.x, pt.y, 0) + pos, pt);
                        }

                        geom.AddFace();
                    }
                    else
                    {
                        foreach (int id in ss.indexList)
                        {
                            Vector3 coo = macroMesh.coords[id].coord;   //-888
                            geom.AddVertex(coo.x, coo.y, coo.z, coo.x, coo.y);
                        }

                        geom.AddFace();   //-888
                    }
                }

                // With one material the filled node is returned; otherwise a group node holds
                // every per-material node, including the empty ones.
                if (geoms.Length == 1)
                {   //-888
                    retSceneNode = geoms[0];
                }
                else
                {   //-888
                    retSceneNode = SceneManager.CreateGroupNode();
                    for (int i = 0; i < visualizationMaterials.Count; i++)   //-888
                    {
                        if (geoms[i] != null)
                        {
                            int chandx = retSceneNode.AddChild(geoms[i]);
                        }
                    }
                }

                return retSceneNode;
            }
            catch   //-888
            {
                return SceneManager.CreateGeometryNode();   //-888
            }
        }

        //169&//168&
        //309//305
        //309//305
        //309//305
        //309//305
        //309//305
        //309//305
        //309//305
        //309//305
        //309//305
        //309//305
        //309//305
        //309//305
        public override ISceneNode GetVisualizationObject()   //-888
        {
            // For a selected element the base builds the cached visual, selection highlighting is
            // applied and that visual is returned; if this fails, the normal path below is used
            // instead.
            if (IsSelected)
            {
                try
                {
                    ISceneNode isn = base.GetVisualizationObject();
                    VisuHelper.ApplySelection(this, visualizationObject);
                    return visualizationObject;
                }
                catch
                {
                }
            }

            ISceneNode nd = base.GetVisualizationObject();
            // When VisuHelper.fillsel returns true the visual from the base is returned without
            // recolouring.
            if (VisuHelper.fillsel(this, visualizationObject))
                return visualizationObject;

            // Without boundary properties, or while the element is hidden, the visual is returned
            // as the base built it.
            BoundaryPropertries3D bp = BoundProps;   //-888
            if (bp != null)   //-888
            {
                if (!this.IsHide)   //-888
                {
                    // This changes the first entry of VisualizationMaterials itself, unlike
                    // CreateMesh and Create, which set their values on a clone; the same
                    // BoundColor is then handed to VisuHelper.fillg with 0.75.
                    IMaterial cloth = VisualizationMaterials[0];
                    cloth.BaseColor = new Color4(bp.BoundColor);
                    cloth.DiffuseIntensity = 0.9;
                    cloth.SpecularIntensity = 0;
                    cloth.BaseTexture = null;   //-888

                    VisuHelper.fillg(this, visualizationObject, bp.BoundColor, 0.75);
                }
            }

            return visualizationObject;
        }

        public override string GetToolTipInfoObjectText()   //-888
        {
            try   //-888
            {   //-888
                // Builds one section for each of GetData(0), GetData(1) and GetData(2), each a
                // resource caption plus four entry values laid out by ResourceHelper.formatString;
                // any failure, such as missing properties, is logged and the base tooltip text is
                // returned instead.
                BoundaryPropertries3D bp = BoundProps;   //-888
                string toolTipinfo = ResourceHelper.GetString("IDS_NAME_SINGLE_BOUNDARY");   //-888
                Boundary4108Entry be = bp.GetData(0);   //-888
                toolTipinfo += ResourceHelper.lineString1;   //-888
                string cap = ResourceHelper.GetString("IDS_TIP_FORHORZ");   //-888
                toolTipinfo = toolTipinfo + cap + ResourceHelper.lineString2;   //-888
                toolTipinfo += ResourceHelper.lineString1;   //-888
                toolTipinfo += string.Format(ResourceHelper.formatString, be.psiTemp, be.psiRs, be.fTemp, be.fRs);   //-888

                Boundary4108Entry bd = bp.GetData(1);   //-888
                toolTipinfo += ResourceHelper.lineString1;   //-888
                cap = ResourceHelper.GetString("IDS_TIP_DOWN");   //-888
                toolTipinfo = toolTipinfo + cap + ResourceHelper.lineString2;   //-888
                toolTipinfo += ResourceHelper.lineString1;   //-888
                toolTipinfo += string.Format(ResourceHelper.formatString, bd.psiTemp, bd.psiRs, bd.fTemp, bd.fRs);   //-888

                Boundary4108Entry bu = bp.GetData(2);   //-888
                toolTipinfo += ResourceHelper.lineString1;   //-888
                cap = ResourceHelper.GetString("IDS_TIP_UP");   //-888
                toolTipinfo = toolTipinfo + cap + ResourceHelper.lineString2;   //-888
                toolTipinfo += ResourceHelper.lineString1;   //-888
                toolTipinfo += string.Format(ResourceHelper.formatString, bu.psiTemp, bu.psiRs, bu.fTemp, bu.fRs);   //-888
                toolTipinfo += ResourceHelper.lineString1;   //-888

                return toolTipinfo;
            }
            catch (Exception ex)   //-888
            {   //-888
                Logging.Log(this, ex.StackTrace, LoggingType.Assert);   //-888
            }   //-888

            return base.GetToolTipInfoObjectText();   //-888
        }   //-888

        //52#//51#
        //254//252
        //254//252
        //254//252
        //254//252
        //261//258
        //261//258
        //261//258
        //261//258
        //261//258
        //261//258
        //261//258
        //68$//67$
        //69(//68(
        //394//391
        //394//391
        //411//407
        //411//407
        public override ObjectToolTipInfo GetToolTipInfoCustomize(Point point, ViewMapGeo viewMap)   //-888
        {

            // No custom behaviour; the base result is returned as is.
            return base.GetToolTipInfoCustomize(point, viewMap);
        }

        //85-//84-
        //85-//84-
        //85-//84-
        //85-//84-
        //85-//84-
        //254//252
        //254//252
        //254//252
        //326//324
        //326//324
        //326//324
        //326//324
        //326//324
        //326//324
        //326//324
        //326//324
        //326//324
        //326//324
        public override ObjectToolTipInfo GetToolTipInfo()   //-888
        {
            // No custom behaviour; the base result is returned as is.
            return base.GetToolTipInfo();   //-888
        }

        /// <summary>
        /// Before returning, each non-null list has its Entry set from the current BoundProps for
        /// its direction, so callers see entries as of this call; null lists are skipped, so list
        /// positions do not always match directions 0 to 2.
        /// </summary>
        public List<FaceList> GetFaceDLList()   //-888
        {
            List<FaceList> fl = new List<FaceList>();
            if (facesHori != null)
            {
                FacesHori.Entry = this.BoundProps.GetData(0);
                fl.Add(facesHori);
            }
            if (facesDown != null)
            {
                FacesDown.Entry = this.BoundProps.GetData(1);
                fl.Add(facesDown);
            }
            if (facesUp__ != null)
            {
                FacesUp__.Entry = this.BoundProps.GetData(2);
                fl.Add(facesUp__);
            }
            return fl;
        }

    }   //-888
}
