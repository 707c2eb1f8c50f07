/*
 * Wraps a 3D scene node, loaded from an object file or passed in, as a placeable document element.
 * Alongside the node it keeps in objectProps one MeshObjectProperties entry and one
 * LightSourceProperties entry per light the node contains. Constructors load or take the node,
 * wrap it in a group, center it and record its extents, then build the properties, the optional 2D
 * replacement symbol and the material list, in that order. Edits flow back through OnAppliedData,
 * which rescales the node to the requested dimensions and shifts it vertically by drop mode, while
 * Rotate and Transform push the new extents back into the properties. For display the node becomes
 * a 2D mesh drawing, a cached drawing or a replacement symbol, or is inserted into section and 3D
 * views; serialization stores the file path and can embed the mesh as a native-format buffer.
 */
using System;
using System.Collections;
using System.Runtime.Serialization;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Text;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Files;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// Serializable document element whose scene node, visualizationObject, is always an IGroupNode
	/// after any constructor wraps a bare node; the node carries this object's GUID so picks in the
	/// scene map back to it.
	/// </summary>
	[Serializable()] 
	public class BMeshObject : BConstructionalElement, IItemTextProvider
	{
        /// <summary>
        /// One shared line style used for every 2D mesh drawing and section insertion produced
        /// here.
        /// </summary>
        public static readonly LineProperties MeshLineProps = new LineProperties(0.01f, Color.Black);

        #region constructors
        /// <summary>
        /// The node is created with LockDispose set, so the finalizer must clear that flag before
        /// asking the scene manager to dispose it.
        /// </summary>
        ~BMeshObject()
		{
            if( visualizationObject != null ) {
				visualizationObject.LockDispose = false;
				SceneManager.DisposeSceneNode( visualizationObject );
				visualizationObject = null;       
			}
		}

        public BMeshObject(
            Document doc,
            string objectFileName )
            : base( doc )
		{
			// Loading failure (null node) aborts construction with an exception, so no half-built
			// object exists.
			visualizationObject = SceneManager.LoadSceneNode( objectFileName );
			if( visualizationObject == null ) {
				throw new BaseInvalidOperationException();
			}
			// A bare node is reparented under a fresh group so the rest of the class, including
			// LoadReplacementMesh, can assume a group root.
			if( !( visualizationObject is IGroupNode ) ) {
				IGroupNode group = SceneManager.CreateGroupNode();
				visualizationObject.Parent = group;
				visualizationObject = group;
			}
			visualizationObject.HardCenterObject();
            // Extents are taken after centering and before LoadReplacementMesh, which needs
            // replacementDim when a symbol asks to be scaled to the object.
            replacementDim = visualizationObject.GetWorldExtends();
			transformation.CopyValuesFrom( visualizationObject.WorldTransform );
            // Stores the path relative to the default object directories when possible; an empty
            // or null result falls back to the full path as given.
            fileName = IOManager.IORegistry[CyFileType.ObjectFile].DefaultPaths.GetRelativePath(objectFileName);
            if( fileName == null || fileName == string.Empty ) {
                fileName = objectFileName;
            }
			visualizationObject.GUID = this.ObjectGuid;
            visualizationObject.Selectable = true;
			visualizationObject.LockDispose = true;
            // fileName must already be set here because the generated properties copy it.
            GenerateMeshObjectProperties();
            LoadReplacementMesh();
            ClearVisualizationMaterials();
            visualizationObject.ExtractMaterials( visualizationMaterials );
            itemText = string.Empty;
		}

        /// <summary>
        /// Same setup as the file-loading constructor but takes an already built node; a null or
        /// empty file name leaves fileName empty instead of trying to relativize it.
        /// </summary>
        public BMeshObject(
            Document doc, 
            ISceneNode sceneNode, 
            string objectFileName )
            : base( doc )
		{
			visualizationObject = sceneNode;
			if( visualizationObject == null ) {
				throw new BaseInvalidOperationException();
			}
			if( !( visualizationObject is IGroupNode ) ) {
				IGroupNode group = SceneManager.CreateGroupNode();
				visualizationObject.Parent = group;
				visualizationObject = group;
			}
			visualizationObject.HardCenterObject();
            replacementDim = visualizationObject.GetWorldExtends();
			transformation.CopyValuesFrom( visualizationObject.WorldTransform );
            if( objectFileName == null || objectFileName == string.Empty ) {
                fileName = string.Empty;
            }
            else {
                fileName = IOManager.IORegistry[CyFileType.ObjectFile].DefaultPaths.GetRelativePath(objectFileName);
                if( fileName == null || fileName == string.Empty ) {
                    fileName = objectFileName;
                }
            }
            visualizationObject.GUID = this.ObjectGuid;
            visualizationObject.Selectable = true;
			visualizationObject.LockDispose = true;
            GenerateMeshObjectProperties();
            LoadReplacementMesh();
            ClearVisualizationMaterials();
			visualizationObject.ExtractMaterials( visualizationMaterials );
            itemText = string.Empty;
		}
			
        /// <summary>
        /// Copy used for undo and cloning: the node is cloned rather than shared, then receives
        /// this object's GUID and transformation, and the mesh statistics are recounted from the
        /// clone.
        /// </summary>
        public BMeshObject( BMeshObject source )
            : base( source )
        {
            fileName = source.fileName;
            visualizationObject = source.visualizationObject.Clone( true, false );
            if( visualizationObject == null ) {
                throw new BaseInvalidOperationException();
            }
            visualizationObject.GUID = this.ObjectGuid;
            visualizationObject.Selectable = true;
            visualizationObject.LockDispose = true;
            visualizationObject.TransformControl.SetTransform( transformation );
            // Props comes from the objectProps copied by the base constructor; without a
            // MeshObjectProperties entry the copy is unusable, so it throws.
            MeshObjectProperties moProps = this.Props;
            if( moProps == null ) {
                throw new BaseInvalidOperationException();
            }
            visualizationObject.Name = moProps.ObjectName;
            CalculateMeshObjectProperties();
            visualizationObject.DropMode = moProps.DropMode;
            visualizationObject.DefaultZ = moProps.HeightFloor;
            moProps.ObjectInfo = visualizationObject.NonVisualChunks;
            useReplacement2D = source.useReplacement2D;
            // A new Transform3D and a new V2DObjectList are constructed from the source's, so the
            // copy does not hold the source's transform or list object.
            replacementTransformation = new Transform3D( source.replacementTransformation );
            if( source.replacement2D != null ) {
                replacement2D = new V2DObjectList( source.replacement2D );
            }
			ClearVisualizationMaterials();
			visualizationObject.ExtractMaterials( visualizationMaterials );
            itemText = source.itemText;
        }

		// Deserialization constructor
		protected BMeshObject(SerializationInfo info, StreamingContext context) : 
            base(info, context)	
		{
			// Get the data
            string filenameAsLoaded = (string)info.GetValue("fileName", typeof(string));
            // The stored file name is passed by reference through ConvertToCaadOne before any use.
            BaseObject.ConvertToCaadOne( ref filenameAsLoaded );
            bool fileEmbedded = false;
            try {
                // The embedded flag is read only for files passing CheckFileVersion(context, 0,
                // 5); any exception while reading it is swallowed and leaves the flag false, so
                // the object is loaded from its file path.
                if( DocumentLoader.CheckFileVersion( context, 0, 5 ) ) {
                    fileEmbedded = (bool)info.GetValue("fileEmbedded",typeof(bool));
                }
            }
            catch( Exception ) {}
            // Embedded meshes are read from the stored byte buffer with the "cyg" loader; unlike
            // the file path branch, this one neither wraps the node in a group nor recenters it.
            if( fileEmbedded ) {
                byte[] buffer = (byte[])info.GetValue("fileBuffer",typeof(byte[]));
                if( buffer == null ) {
                    throw new ObjectFileNotFoundException( "MeshObjectContentsNotFound", filenameAsLoaded );
                }
                ISceneNodeLoader loader = IOManager.IORegistry[CyFileType.ObjectFile].FindLoaderByExtension("cyg") as ISceneNodeLoader;
                if( loader == null ) {
                    throw new ObjectFileNotFoundException( "MeshObjectContentsNotFound", filenameAsLoaded );
                }
                MemoryStream ms = new MemoryStream(buffer);
                visualizationObject = loader.Load(ms);
                if( visualizationObject == null ) {
                    throw new ObjectFileNotFoundException( "MeshObjectContentsNotFound", filenameAsLoaded );
                }
            }
            else {
                // Without embedding, an empty stored file name leaves nothing to load.
                if( filenameAsLoaded == null || filenameAsLoaded == string.Empty ) {
                    throw new BaseInvalidOperationException();
                }
                visualizationObject = SceneManager.LoadSceneNode( filenameAsLoaded );
                if( visualizationObject == null ) {
                    throw new ObjectFileNotFoundException( "MeshObjectContentsNotFound", filenameAsLoaded );
                }
                if( !( visualizationObject is IGroupNode ) ) {
                    IGroupNode group = SceneManager.CreateGroupNode();
                    visualizationObject.Parent = group;
                    visualizationObject = group;
                }
                visualizationObject.HardCenterObject();
            }
            replacementDim = visualizationObject.GetWorldExtends();
            fileName = filenameAsLoaded;
			visualizationObject.GUID = this.ObjectGuid;
            visualizationObject.Selectable = true;
			visualizationObject.LockDispose = true;
			// The transformation restored by the base deserializer is pushed onto the node so the
			// scene matches the saved placement.
			visualizationObject.TransformControl.SetTransform( transformation );
            MeshObjectProperties moProps = this.Props;
            if( moProps == null ) {
                throw new BaseInvalidOperationException();
            }
            visualizationObject.Name = moProps.ObjectName;
            CalculateMeshObjectProperties();
            visualizationObject.DropMode = moProps.DropMode;
            visualizationObject.DefaultZ = moProps.HeightFloor;
            moProps.ObjectInfo = visualizationObject.NonVisualChunks;
            // These keys match the names written in GetObjectData; itemText is read only for
            // versions passing CheckFileVersion(context, 0, 4) and defaults to empty for older
            // files.
            useReplacement2D = (bool)info.GetValue("useReplacement2D",typeof(bool));
            replacementTransformation = (Transform3D)info.GetValue("replacementTransformation",typeof(Transform3D));
			LoadReplacementMesh();
            if( DocumentLoader.CheckFileVersion( context, 0, 4 ) ) {
                itemText = info.GetString("itemText");
            }
            else {
                itemText = string.Empty;
            }
		}
        #endregion

		#region implemented IItemTextProvider
        /// <summary>
        /// Free text attached to the item, exposed through IItemTextProvider and saved under
        /// "itemText".
        /// </summary>
        public string ItemText {
            get { 
                return itemText;
            }
            set { 
                itemText = value; 
            }
        }
		#endregion

        #region overridden properties
        public override SolidCollList Solids {
            get {
                return solids;
            }
        }

        /// <summary>
        /// The face list is built lazily on first access and reused while it is non-empty.
        /// </summary>
        public override Poly3ExList FacesPolys {
            get {
                GenerateSolidFacePolys();
                return solidFacePolys;
            }
        }
        #endregion
        
        #region overridden event handler methods
        /// <summary>
        /// After the property pages apply data, the node is renamed, rescaled and dropped to match
        /// each MeshObjectProperties entry, and light settings are pushed back into the scene
        /// lights.
        /// </summary>
        protected override void OnAppliedData( AppliedDataEventArgs eventArgs )
        {
            base.OnAppliedData( eventArgs );
            // Lights are collected in the same ExtractLights order used when the
            // LightSourceProperties were created, so PreviewIndex maps each entry to its light.
            ISceneNodeList lights = new SceneNodeList();
            visualizationObject.ExtractLights( lights );
            foreach( object props in objectProps ) {
                if( props is MeshObjectProperties ) {
                    MeshObjectProperties moProps = (MeshObjectProperties)props;
                    // Bounds are invalidated so the extents read next reflect the current
                    // transform.
                    visualizationObject.InvalidateBounds( true );
                    visualizationObject.Name = moProps.ObjectName;
                    visualizationObject.DropMode = moProps.DropMode;
                    visualizationObject.DefaultZ = moProps.HeightFloor;
                    Vector3 worldExt = visualizationObject.GetWorldExtends();
                    // Scale factors map current extents to requested sizes, e.g. extent x 2.0 and
                    // Width 3.0 give sx 1.5; a near-zero extent keeps factor 1.0 to avoid dividing
                    // by zero.
                    double sx = Torvolio.CyMath.Util.NearZero(worldExt.x) ? 1.0 : moProps.Width / worldExt.x;
                    double sy = Torvolio.CyMath.Util.NearZero(worldExt.y) ? 1.0 : moProps.Depth / worldExt.y;
                    double sz = Torvolio.CyMath.Util.NearZero(worldExt.z) ? 1.0 : moProps.Height / worldExt.z;
                    visualizationObject.TransformControl.PreScaleBy( sx, sy, sz );
                    // The same pre-scale is applied to the node and to the stored transformation
                    // so both stay in step.
                    transformation.PreScale( sx, sy, sz );
                    double minz = visualizationObject.WorldBounds.BoxMin.z;
                    double fz = 0.0;
                    double rz = 0.0;
                    // With no foil both drop levels stay 0.0, so drops target z = 0.
                    if( Foil != null ) {
                        Vector3 pos = visualizationObject.GetWorldPosition();
                        fz = Foil.GetDropLevel( pos.x, pos.y, true );
                        rz = Foil.GetDropLevel( pos.x, pos.y, false );
                    }
                    // dz is the vertical shift that puts the object where its drop mode wants it,
                    // e.g. FixedHeight with floor level 0.0, HeightFloor 0.8 and current bottom
                    // 0.5 gives dz 0.3.
                    double dz = 0.0;
                    switch( moProps.DropMode ) {
                        // the object files' loader (CygSceneNodeLoader) gives the modes Ceiling and Floor
                        case DropMode.Ceiling:
                        case DropMode.DropToRoof:
                            dz = rz - visualizationObject.WorldBounds.BoxMax.z;
                            break;
                        case DropMode.FixedHeight:
                            dz = fz + moProps.HeightFloor - minz;
                            break;
                        case DropMode.Floor:
                        case DropMode.DropToFoil:
                            dz = fz - minz;
                            break;
                        case DropMode.None:
                        default:
                            break;
                    }
                    // The vertical correction is applied without an undo entry, as part of the
                    // data application.
                    Move( new Vector3( 0.0, 0.0, dz ), false );                
                }
                else if( props is LightSourceProperties ) {
                    LightSourceProperties lProps = (LightSourceProperties)props;
                    // A PreviewIndex outside the extracted lights is ignored rather than raising
                    // an error.
                    if ( lProps.PreviewIndex >= 0 ) {
                        if ( lProps.PreviewIndex < lights.Count ) {
                            lProps.CopyValuesTo( (ILightNode)lights[lProps.PreviewIndex] );
                        }
                    }
                }
            }
        }                                                        

        /// <summary>
        /// For moves, the origin's z is replaced by the top of the bounds for ceiling and roof
        /// modes and by the bottom otherwise, so the tool snaps the face that touches the drop
        /// level.
        /// </summary>
        public override Vector3 GetMutationOrigin( Modifications modification )
        {
            Vector3 retVal = base.GetMutationOrigin( modification );
            if( FlagSet.AnyFlagsSet( modification, Modifications.MoveX | Modifications.MoveY | Modifications.MoveZ ) ) {
                if( Props != null ) {
                    if( Props.DropMode == DropMode.DropToRoof || Props.DropMode == DropMode.Ceiling ) {
                        retVal.z = visualizationObject.WorldBounds.BoxMax.z;
                    }
                    else {
                        retVal.z = visualizationObject.WorldBounds.BoxMin.z;
                    }
                }
            }
            return retVal;
        }
        
        /// <summary>
        /// Maps the drop mode to the tool constraint; DropMode.None explicitly returns no
        /// constraint, while a missing Props or an unlisted mode falls back to the base.
        /// </summary>
        public override ToolConstraint GetMutationConstraint( Tool tool, Modifications modification )
        {
            MeshObjectProperties moProps = this.Props;
            if( moProps != null ) {
                switch( moProps.DropMode ) {
                    case DropMode.Ceiling:
                    case DropMode.DropToRoof:
                        return new ToolConstraintDropLevel( false );
                    case DropMode.FixedHeight:
                        return new ToolConstraintFixedLevel( moProps.HeightFloor );
                    case DropMode.Floor:
                    case DropMode.DropToFoil:
                        return new ToolConstraintDropLevel( true );
                    case DropMode.None:
                        return null;
                }
            }
            return base.GetMutationConstraint( tool, modification );
        }
        
        public override void Move( Vector3 translation, bool createUndoEntry )
        {
            base.Move( translation, createUndoEntry );
        }
        
        /// <summary>
        /// After rotating, the new world extents are written back into the properties so the
        /// property pages show the rotated size.
        /// </summary>
        public override void Rotate( Vector3 center, Vector3 axis, double angle, bool createUndoEntry )
        {
            base.Rotate( center, axis, angle, createUndoEntry );
            if( visualizationObject != null ) {
                MeshObjectProperties moProps = this.Props;
                Vector3 worldExt = visualizationObject.GetWorldExtends();
                moProps.Width = worldExt.x;
                moProps.Height = worldExt.z;
                moProps.Depth = worldExt.y;
                double minz = visualizationObject.WorldBounds.BoxMin.z;
                double fz = 0.0;
                if( Foil != null ) {
                    Vector3 pos = visualizationObject.GetWorldPosition();
                    fz = Foil.GetDropLevel( pos.x, pos.y );
                }
                // A free-standing object records its new bottom height above the foil; other modes
                // call Move with a zero vector and no undo entry instead of storing HeightFloor.
                if( moProps.DropMode == DropMode.None ) {
                    moProps.HeightFloor = minz - fz;
                }
                else {
                    Move( new Vector3( 0.0, 0.0, 0.0 ), false );
                }
            }
        }
        
        /// <summary>
        /// Mirrors Rotate for an arbitrary matrix: extents go back into the properties, and
        /// HeightFloor is updated only in DropMode.None.
        /// </summary>
        public override void Transform( Matrix4 matrix, bool createUndoEntry )
        {
            base.Transform( matrix, createUndoEntry );
            if( visualizationObject != null ) {
                MeshObjectProperties moProps = this.Props;
                Vector3 worldExt = visualizationObject.GetWorldExtends();
                moProps.Width = worldExt.x;
                moProps.Height = worldExt.z;
                moProps.Depth = worldExt.y;
                double minz = visualizationObject.WorldBounds.BoxMin.z;
                double fz = 0.0;
                if( Foil != null ) {
                    Vector3 pos = visualizationObject.GetWorldPosition();
                    fz = Foil.GetDropLevel( pos.x, pos.y );
                }
                if( moProps.DropMode == DropMode.None ) {
                    moProps.HeightFloor = minz - fz;
                }
                else {
                    Move( new Vector3( 0.0, 0.0, 0.0 ), false );
                }
            }
        }
        
        /// <summary>
        /// Returns null for a null view manager; any exception while building is swallowed, so
        /// callers may get an empty or partially filled list.
        /// </summary>
        public virtual V2DObjectList Get2DRep( ViewMan2D viewMan )
        {
            V2DObjectList objList = null;
            if( viewMan == null ) {
                return objList;
            }
            try {
                if( viewMan is ViewManTopView ) { // TopView
                    // In the top view an enabled replacement symbol is returned instead of the
                    // mesh drawing.
                    if( this.replacement2D != null && this.useReplacement2D ) {
                        objList = new V2DObjectList( this.replacement2D );
                        Vector3 t = new Vector3();
                        Vector3 r = new Vector3();
                        Vector3 s = new Vector3();
                        Vector3 sh = new Vector3();
                        // Splits the stored transformation matrix into translation, rotation,
                        // scale and shear vectors.
                        Matrix4.Decompose( this.transformation.Matrix, t, r, s, sh );
                        Matrix4 rot = new Matrix4();
                        rot.InitAxisRotated( new Vector3( 0.0, 0.0, 1.0 ), s.z );
                        objList.Transform( rot );
                        return objList;
                    }
                }
                objList = new V2DObjectList();
                V2DMeshObject mo = new V2DMeshObject(
                    this.visualizationObject,
                    this.visualizationObject.GetWorldPosition(),
                    viewMan.Transform.Inverse(),
                    MeshLineProps,
                    V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable,
                    viewMan.RepresentationFlags );
                int id = objList.Add( mo );
            }
            catch( Exception ) {}
            return objList;
        }
        
        /// <summary>
        /// Picks the 2D representation for a view: the replacement symbol in the top view, a cached
        /// drawing while an object is being placed, a section insertion in section views, or a
        /// freshly built mesh drawing.
        /// </summary>
        public override void Insert2DRep( ViewMan2D viewMan )
        {
            if( viewMan == null ) {
                return;
            }
            if( viewMan is ViewManTopView && this.replacement2D != null && this.useReplacement2D ) {
                V2DObjectList list = new V2DObjectList( this.replacement2D );
                // Here the replacement is transformed by the full stored transformation matrix
                // before its items are inserted one by one.
                list.Transform( this.transformation.Matrix );
                foreach( V2DObject o in list ) {
                    viewMan.InsertV2DObject( this, o );
                }
            }
            else {
                V2DMeshObject mo = null;
                Matrix4 viewMatrix = viewMan.Transform.Inverse();
                if( viewMan is ViewManTopView ) {   // Top View
                    if( Document != null && Document.ToolStack != null && Document.ToolStack.Peek() is ToolPlaceObject &&
                        ( Document.ToolStack.Peek().Cursor is CursorBaseObject ) &&
                        ( ( (CursorBaseObject)Document.ToolStack.Peek().Cursor ).MeshObjectCache != null ) ) {
                        // The placing cursor's cache is a dictionary keyed by view GUID string,
                        // holding per-file dictionaries of ready-made mesh drawings keyed by
                        // fileName.
                        StringObjectDictionary cache = ( (CursorBaseObject)Document.ToolStack.Peek().Cursor ).MeshObjectCache;
                        if( cache.ContainsKey( viewMan.ViewManGuid.ToString() )
                            && visualizationObject != null ) {
                            cache = cache.GetByKey( viewMan.ViewManGuid.ToString() ) as StringObjectDictionary;  
                            if( cache != null && cache.ContainsKey( fileName ) ) {
                                V2DMeshObject tmpV2DObject = cache.GetByKey( fileName ) as V2DMeshObject;
                                if( tmpV2DObject != null ) {
                                    // The cached drawing is cloned so the cache entry is not
                                    // moved; only the object's translation, mapped into view
                                    // space, is applied to the clone.
                                    mo = (V2DMeshObject)tmpV2DObject.Clone();
                                    // need position
                                    Vector3 pos = transformation.ExtractTranslate();
                                    pos.Transform( viewMatrix );
                                    Matrix4 moveMatrix = new Matrix4();
                                    moveMatrix.InitTranslated( pos.x, pos.y, pos.z );
                                    mo.Transform( moveMatrix );
                                    viewMan.InsertV2DObject( this, mo );
                                    return;                    
                                }
                            }
                        }
                   }
                }
                else if( viewMan is ViewManSection ) {
                    ((ViewManSection)viewMan).InsertMeshObject(
                        this,
                        visualizationObject,
                        MeshLineProps,
                        FillProperties.Empty,
                        V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable );
                    // Section views build their own representation, so the generic mesh drawing
                    // below is skipped.
                    return;
                }
                mo = new V2DMeshObject(
                    visualizationObject,
                    visualizationObject.GetWorldPosition(),
                    viewMatrix,
                    MeshLineProps,
                    V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable,
                    viewMan.RepresentationFlags );
                viewMan.InsertV2DObject( this, mo );
            }
        }
        
        /// <summary>
        /// Selection and highlight state are copied onto the node before it is handed to the 3D
        /// view.
        /// </summary>
        public override void Insert3DRep( ViewMan3D viewMan )
        {
            ISceneNode node = GetVisualizationObject();
            node.Selected = objectSelected;
            node.Highlighted = objectHighlighted;
            viewMan.InsertVisualizationObject( this, node );
        }

        /// <summary>
        /// Writes the file name, replacement settings and item text, then decides whether to embed
        /// the mesh according to the writer's "FileEmbedding" option.
        /// </summary>
        public override void GetObjectData( SerializationInfo info, StreamingContext context )
        {
            base.GetObjectData( info, context );
            info.AddValue("fileName",fileName);
            info.AddValue("useReplacement2D",useReplacement2D);
            info.AddValue("replacementTransformation",replacementTransformation);
            info.AddValue("itemText",itemText);
            // check the serialization context for the options and decide whether to embed the file
            bool doWriteFile = false;
            // Outside a DocumentWriter context nothing is embedded and fileEmbedded is written as
            // false.
            SerializationContext serializationContext = context.Context as SerializationContext;
            if( serializationContext != null ) {
                if( serializationContext.CurrentWriter is DocumentWriter ) {
                    DocumentWriter docWriter = serializationContext.CurrentWriter as DocumentWriter;
                    FileEmbeddingType writingType = (FileEmbeddingType)docWriter.WriterOptions["FileEmbedding"];
                    if( writingType == FileEmbeddingType.All ) {
                        doWriteFile = true;
                    }
                    else if( writingType == FileEmbeddingType.None ) {
                        doWriteFile = false;
                    }
                    else if( writingType == FileEmbeddingType.NonStandard || writingType == FileEmbeddingType.AllowForeignFormat ) {
                        // embed if the file is not in one of the default directories
                        doWriteFile = ( IOManager.IORegistry[CyFileType.ObjectFile].DefaultPaths.GetAbsolutePath( fileName ) == null);
                    }
                    // embedding is only supported in the native format for meshes, i.e. *.cyg
                    if( doWriteFile ) {
                        ISceneNodeWriter writer = IOManager.IORegistry[CyFileType.ObjectFile].FindWriterByExtension( "cyg" ) as ISceneNodeWriter;
                        if( writer != null ) {
                            MemoryStream ms = new MemoryStream();
                            // fileBuffer is added only after a successful write; a failed write or
                            // a missing "cyg" writer resets the flag so fileEmbedded never claims
                            // a buffer that was not stored.
                            if( writer.Write( visualizationObject, ms, null ) ) {
                                info.AddValue("fileBuffer", ms.ToArray());
                            }
                            else {
                                doWriteFile = false;
                            }
                        }
                        else {
                            doWriteFile = false;
                        }
                    }
                }
            }
            // Written last so it reflects the final outcome of the embedding attempt; the
            // deserializer reads this key before deciding where to load the mesh from.
            info.AddValue("fileEmbedded", doWriteFile );
        }
        
        /// <summary>
        /// The undo copy does not assign a new GUID here, unlike Clone.
        /// </summary>
        public override object CloneUndo()
        {
            return new BMeshObject( this );
        }
        
        public override string GetTypeName( Torvolio.CyGUI.Base.TypeNameCase nameCase )
        {
            switch (nameCase) {
                case Torvolio.CyGUI.Base.TypeNameCase.Singular:
                    return ResourceHelper.GetString( "MeshObjectName" );
                case Torvolio.CyGUI.Base.TypeNameCase.Plural :
                    return ResourceHelper.GetString( "MeshObjectNamePlural" );                
                case Torvolio.CyGUI.Base.TypeNameCase.Unnamed:
                    return ResourceHelper.GetString( "MeshObjectNameUnnamed" );
                default:
                    return base.GetTypeName( nameCase );
            }
        }
        
        /// <summary>
        /// Titles the dialog with the object name and lets data events reach all sheets; returns
        /// null when there is no dialog.
        /// </summary>
        public override IList PreparePageDialog( Torvolio.CyGUI.Base.CyDialogPageArgs args )
        {
            if( args.PageDialog == null ) {
                return null;
            }
            ( (System.Windows.Forms.Control)args.PageDialog ).Text = Props.ObjectName;
            IList list = AddDialogPages( args );
            args.PageDialog.DataEventHandling = PageEventHandlingType.AllSheets;
            return list;
        }

		public override ISceneNode GetVisualizationObject()
		{
			return visualizationObject;
		}        

        /// <summary>
        /// A user-facing clone gets a fresh GUID, and its node is retagged so scene picks resolve
        /// to the new object rather than the original.
        /// </summary>
        public override object Clone()
        {
            BMeshObject newBMO = new BMeshObject( this );
            newBMO.objectGuid = System.Guid.NewGuid();
            if( newBMO.visualizationObject != null ) {
                newBMO.visualizationObject.GUID = newBMO.objectGuid;
            }
            return newBMO;
        }		

        /// <summary>
        /// Searches the node's non-visual chunks for the info chunk and builds the tooltip from it,
        /// cloning the image; if several match, the last one decoded wins.
        /// </summary>
        public override ObjectToolTipInfo GetToolTipInfo()
        {
            ObjectToolTipInfo ti = null;
            if( visualizationObject != null ) {
                IFileChunkCollection chunks = visualizationObject.NonVisualChunks;
                if( chunks != null ) {
                    foreach( FileChunk fc in chunks ) {
                        if( fc.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO ) {
                            CygFileInfo cfi = CygFile.DecodeInfoChunk( fc );
                            if( cfi != null ) {
                                ti = new ObjectToolTipInfo();
                                ti.ToolTipTitle = cfi.ToolTipTitle;
                                ti.ToolTipText = cfi.ToolTipText;
                                if( cfi.ToolTipImage != null ) {
                                    ti.ToolTipImage = (Image)cfi.ToolTipImage.Clone();
                                    cfi.Dispose();
                                }
                            }
                        }
                    }
                }
            }
            // Falls back to the base tooltip when no info chunk was found or it produced nothing.
            if( ti == null || ti.IsEmpty ) {
                ti = base.GetToolTipInfo();
            }
            return ti;
        }

        public override string GetToolTipInfoObjectText()
        {
            return String.Format( ResourceHelper.GetString( "BMObjectInfoToolTipInformation" ), base.GetToolTipInfoObjectText(), Props.ObjectName );
        }

		#region OnDeserializationFinished()
		public override void OnDeserializationFinished() 
		{
			// 1. allow the base object to finish
			base.OnDeserializationFinished();
		
            // 2. fix the references of the dependant objects
            if( visualizationObject != null ) {
                // Materials are reassigned from the deserialized list before light settings are
                // reapplied by PreviewIndex, as in OnAppliedData.
                visualizationObject.ReassignMaterials( visualizationMaterials );
                ISceneNodeList lights = new SceneNodeList();
                visualizationObject.ExtractLights( lights );
                foreach( object props in objectProps ) {
                    if( props is LightSourceProperties ) {
                        LightSourceProperties lProps = (LightSourceProperties)props;
                        if ( lProps.PreviewIndex >= 0 ) {
                            if ( lProps.PreviewIndex < lights.Count ) {
                                lProps.CopyValuesTo( (ILightNode)lights[lProps.PreviewIndex] );
                            }
                        }
                    }
                }
            }
        }
        #endregion
        #endregion

        #region inner members
        public string Filename 
        {
            get {
                return fileName;
            }
        }
        /// <summary>
        /// Tests the node's world bounding box against the planes: returns false as soon as all
        /// eight corners of the box lie outside one non-null plane, and true otherwise, including
        /// for an empty array; a null node counts as outside.
        /// </summary>
        protected bool InsideClipPlanes( Plane[] clippingPlanes ) 
        {
            if( clippingPlanes == null ) {
                throw new BaseArgumentNullException( "clippingPlanes" );
            }
			if( visualizationObject == null ) {
				return false;
			}
			IBounds bounds = visualizationObject.WorldBounds;
			Vector3 min = bounds.BoxMin;
			Vector3 max = bounds.BoxMax;
			Vector3 c1 = new Vector3( min.x, min.y, min.z );
			Vector3 c2 = new Vector3( min.x, max.y, min.z );
			Vector3 c3 = new Vector3( max.x, max.y, min.z );
			Vector3 c4 = new Vector3( max.x, min.y, min.z );
			Vector3 c5 = new Vector3( min.x, min.y, max.z );
			Vector3 c6 = new Vector3( min.x, max.y, max.z );
			Vector3 c7 = new Vector3( max.x, max.y, max.z );
			Vector3 c8 = new Vector3( max.x, min.y, max.z );
			foreach( Plane p in clippingPlanes ) {
				if( p != null ) {
					Torvolio.CyMath.Util.PlaneSide res = p.GetPlaneSide( c1 );
					if( res != Torvolio.CyMath.Util.PlaneSide.Inside && res != Torvolio.CyMath.Util.PlaneSide.On ) {
						res = p.GetPlaneSide( c2 );
						if( res != Torvolio.CyMath.Util.PlaneSide.Inside && res != Torvolio.CyMath.Util.PlaneSide.On ) {
							res = p.GetPlaneSide( c3 );
							if( res != Torvolio.CyMath.Util.PlaneSide.Inside && res != Torvolio.CyMath.Util.PlaneSide.On ) {
								res = p.GetPlaneSide( c4 );
								if( res != Torvolio.CyMath.Util.PlaneSide.Inside && res != Torvolio.CyMath.Util.PlaneSide.On ) {
									res = p.GetPlaneSide( c5 );
									if( res != Torvolio.CyMath.Util.PlaneSide.Inside && res != Torvolio.CyMath.Util.PlaneSide.On ) {
										res = p.GetPlaneSide( c6 );
										if( res != Torvolio.CyMath.Util.PlaneSide.Inside && res != Torvolio.CyMath.Util.PlaneSide.On ) {
											res = p.GetPlaneSide( c7 );
											if( res != Torvolio.CyMath.Util.PlaneSide.Inside && res != Torvolio.CyMath.Util.PlaneSide.On ) {
												res = p.GetPlaneSide( c8 );
												if( res != Torvolio.CyMath.Util.PlaneSide.Inside && res != Torvolio.CyMath.Util.PlaneSide.On ) {
													return false;
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
            return true;
        }
		#endregion

        #region [private methods]
        /// <summary>
        /// Walks the node tree and adds every triangle of each display list, transformed into world
        /// space by that node's world matrix, as its own single-triangle polygon.
        /// </summary>
        private void GenerateSolidFacePolys( ISceneNode node )
        {
            if( node == null ) {
                return;
            }
            if( solidFacePolys == null ) {
                solidFacePolys = new Poly3ExList();
            }
            IDisplayList displayList = node.DisplayList;
            if( displayList != null ) {
                Matrix4 worldMatrix = new Matrix4( node.WorldTransform.Matrix );
                Matrix4 invWorldMatrix = new Matrix4( worldMatrix );
                invWorldMatrix[3,0] = 0.0;
                invWorldMatrix[3,1] = 0.0;
                invWorldMatrix[3,2] = 0.0;
                invWorldMatrix = invWorldMatrix.Inverse();
                Matrix4 invTransWorldMatrix = invWorldMatrix.Transposed();
                Vector3 p1 = new Vector3();
                Vector3 p2 = new Vector3();
                Vector3 p3 = new Vector3();
                // Each face yields three vertex indices; the fetched vertices are transformed
                // copies, so the display list itself is not changed.
                for( int f = 0; f < displayList.FaceCount; f ++ ) {
                    int i1 = 0;
                    int i2 = 0;
                    int i3 = 0;
                    displayList.GetFace( f, ref i1, ref i2, ref i3 );
                    displayList.GetVertex( i1, p1 );
                    displayList.GetVertex( i2, p2 );
                    displayList.GetVertex( i3, p3 );
                    Vector3 tp1 = p1.Transformed( worldMatrix );
                    Vector3 tp2 = p2.Transformed( worldMatrix );
                    Vector3 tp3 = p3.Transformed( worldMatrix );
                    Poly3 p = new Poly3();
                    Poly3Ex pe = new Poly3Ex();
                    p.Points.Add( tp1 );
                    int pi2 = p.Points.Add( tp2 );
                    int pi3 = p.Points.Add( tp3 );
                    pe.AddPoly( p );
                    int index = solidFacePolys.Add( pe );
                }
            }
            for( int i = 0; i < node.ChildCount; i ++ ) {
                GenerateSolidFacePolys( node.GetChild( i ) );
            }
        }
        /// <summary>
        /// Skips generation when faces already exist or there is no node.
        /// </summary>
        private void GenerateSolidFacePolys()
        {
            if( solidFacePolys.Count > 0 || visualizationObject == null ) {
                return;
            }
            GenerateSolidFacePolys( visualizationObject );
        }

        /// <summary>
        /// Recursively accumulates face, vertex, distinct material and distinct texture counts;
        /// textures are checked only when their material is first seen, and only non-null children
        /// count as subobjects.
        /// </summary>
        private void CalculateMeshObjectProperties( ISceneNode node, MaterialList materialList, TextureList textureList )
        {
            if( node == null ) {
                return;
            }
            MeshObjectProperties moProps = this.Props;
            if( moProps == null ) {
                return;
            }
            IDisplayList displayList = node.DisplayList;
            if( displayList != null ) {
                moProps.AreaCount += displayList.FaceCount;
                moProps.PointCount += displayList.VertexCount;
                // Shared lists across the recursion make counts distinct, e.g. two children using
                // one material with a base texture give MaterialCount 1 and TextureCount 1 but
                // SubobjectCount 2.
                if( materialList.IndexOf( displayList.Material ) < 0 ) {
                    moProps.MaterialCount++;
                    int index = materialList.Add( displayList.Material );
                    if( displayList.Material.BaseTexture != null ) {
                        if( textureList.IndexOf( displayList.Material.BaseTexture ) < 0 ) {
                            moProps.TextureCount++;
                            int tindex = textureList.Add( displayList.Material.BaseTexture );
                        }
                    }
                    if( displayList.Material.NormalMap != null ) {
                        if( textureList.IndexOf( displayList.Material.NormalMap ) < 0 ) {
                            moProps.TextureCount++;
                            textureList.Add( displayList.Material.NormalMap );
                        }
                    }
                }
            }
            for( int i = 0; i < node.ChildCount; i ++ ) {
                if( node.GetChild( i ) != null ) {
                    moProps.SubobjectCount++;
                    CalculateMeshObjectProperties( node.GetChild( i ), materialList, textureList );
                }
            }
        }
        /// <summary>
        /// Resets every counter before recounting, so repeated calls do not add up.
        /// </summary>
        private void CalculateMeshObjectProperties()
        {
            MeshObjectProperties moProps = this.Props;
            if( moProps == null ) {
                return;
            }
            moProps.SubobjectCount = 0;
            moProps.AreaCount = 0;
            moProps.PointCount = 0;
            moProps.MaterialCount = 0;
            moProps.TextureCount = 0;
            MaterialList materialList = new MaterialList();
            TextureList textureList = new TextureList();
            CalculateMeshObjectProperties( visualizationObject, materialList, textureList );
        }

        /// <summary>
        /// Reads an optional 2D replacement symbol stored in the node's chunks; failures are logged
        /// and leave no replacement.
        /// </summary>
        private void LoadReplacementMesh()
        {
            try {
                ISceneNode node = visualizationObject;
                // When the group root has no chunks of its own and wraps exactly one child, as
                // after the constructors' wrapping, the symbol is looked up on that child.
                if( node.NonVisualChunks == null || node.NonVisualChunks.Count < 1 ) {
                    IGroupNode grp = node as IGroupNode;
                    if( grp != null ) {
                        if( grp.ChildCount == 1 ) {
                            node = grp.GetChild( 0 );
                        }
                    }
                }
                PersistentSymbol s = SymbolLoader.ReadSymbolChunkFromSceneNode( node );
                if( s == null ) {
                    return;
                }
                replacement2D = s.V2DObjects;
                if( replacement2D != null ) {
                    if( replacement2D.Count > 0 ) {
                        if( s.Transformation != null && s.Transformation != Matrix4.identityMatrix ) {
                            replacement2D.Transform( s.Transformation );
                        }
                        // Scale-to-object stretches the symbol to the mesh footprint, e.g.
                        // replacementDim x 2.0 over bounding width 4.0 gives sx 0.5; z stays 1.0.
                        if( s.ScaleToObject ) {
                            V2DBoundingBox bBox = replacement2D.GetBoundingBox();
                            if( replacementDim != null ) {
                                double sx = replacementDim.x / bBox.Width;
                                double sy = replacementDim.y / bBox.Height;
                                Matrix4 scaleMatrix = new Matrix4();
                                scaleMatrix.InitScaled( sx, sy, 1.0 );
                                replacement2D.Transform( scaleMatrix );
                            }
                        }
                    }
                }
            }
            catch {
                replacement2D = null;
                Torvolio.PrilaZo.Logging.Log( this, "MeshObjectReplacement2D", "The 2D replacement of the mesh object could not be loaded.", Torvolio.PrilaZo.LoggingType.Error );
            }
        }
        /// <summary>
        /// Creates the MeshObjectProperties entry from the node's name, extents, drop mode and
        /// chunks, then one LightSourceProperties entry per light.
        /// </summary>
        private void GenerateMeshObjectProperties()
        {
            MeshObjectProperties oProps = new MeshObjectProperties();
            oProps.FileName = fileName;
            oProps.ObjectName = visualizationObject.Name;
            Vector3 ext = visualizationObject.GetWorldExtends();
            oProps.Width = ext.x;
            oProps.Height = ext.z;
            oProps.Depth = ext.y;
            oProps.DropMode = visualizationObject.DropMode;
            // The node's DefaultZ is taken as its center height, so the bottom is half the height
            // lower, e.g. DefaultZ 1.0 and height 0.4 give HeightFloor 0.8.
            oProps.HeightFloor = visualizationObject.DefaultZ - 0.5f * ext.z;
            oProps.ObjectInfo = visualizationObject.NonVisualChunks;
            oProps.ScaleDistorted = false;
            int idx = objectProps.Add( oProps );
            ISceneNodeList lights = new SceneNodeList();
            visualizationObject.ExtractLights( lights );
            if( lights.Count > 0 ) {
                int cnt = 0;
                foreach( ILightNode lNode in lights ) {
                    LightSourceProperties lProps = new LightSourceProperties( typeof(BMeshObject), 0 );
                    lProps.CopyValuesFrom( lNode );
                    // PreviewIndex records the light's position in ExtractLights order (0, 1, 2,
                    // ...), which later code relies on to find the matching light.
                    lProps.PreviewIndex = cnt;
                    int idx2 = objectProps.Add( lProps );
                    cnt ++;
                }
            }
            CalculateMeshObjectProperties();
        }
        #endregion

        #region [private variables]
        /// <summary>
        /// Stored relative to the default object directories where possible and used as the cache
        /// key in Insert2DRep.
        /// </summary>
        protected string fileName = "";
        private V2DObjectList replacement2D = null;
        private bool useReplacement2D = true;
        private Transform3D replacementTransformation = new Transform3D();
        /// <summary>
        /// Footprint of the centered mesh, set by the constructors before LoadReplacementMesh uses
        /// it for scale-to-object.
        /// </summary>
        private Vector3 replacementDim = null;
        private string itemText;
        #endregion

        #region Material proxy
        /// <summary>
        /// Wraps a material list so materials can be transferred between objects; copying pairs
        /// materials by index up to the shorter list, skipping null entries on either side.
        /// </summary>
        public class MaterialProxy
            : ICopyable<MaterialProxy>
        {
            public MaterialProxy( MaterialList materialList )
            {
                this.materialList = materialList;
            }
            public MaterialList Materials {
                set {
                    this.materialList = value;
                }
                get {
                    return materialList;
                }
            }
            #region ICopyable implementation
            /// <summary>
            /// Copies this proxy's materials into the destination's; a null destination or
            /// destination list throws.
            /// </summary>
            public void CopyValuesTo( MaterialProxy destination )
            {
                if( destination == null || destination.materialList == null ) {
                    throw new BaseArgumentNullException( "destination" );
                }
                MaterialList srcList = this.materialList;
                MaterialList dstList = destination.materialList;
                int minCount = System.Math.Min( srcList.Count, dstList.Count );
                for( int i = 0; i < minCount; i ++ ) {
                    if( srcList[i] != null ) {
                        if( dstList[i] != null ) {
                            srcList[i].CopyTo( dstList[i], false );
                        }
                    }
                }
            }
            /// <summary>
            /// Copies the source's materials into this proxy's list; a null source or source list
            /// throws.
            /// </summary>
            public void CopyValuesFrom( MaterialProxy source )
            {
                if( source == null || source.materialList == null ) {
                    throw new BaseArgumentNullException( "source" );
                }
                MaterialList srcList = source.materialList;
                MaterialList dstList = this.materialList;
                int minCount = System.Math.Min( srcList.Count, dstList.Count );
                for( int i = 0; i < minCount; i ++ ) {
                    if( srcList[i] != null ) {
                        if( dstList[i] != null ) {
                            srcList[i].CopyTo( dstList[i], false );
                        }
                    }
                }
            }
            #endregion
            #region data members
            private MaterialList materialList = null;
            #endregion
        }
        #endregion

        #region MeshProperty Properties
        /// <summary>
        /// Returns the first MeshObjectProperties in objectProps, or null if there is none; several
        /// methods throw or return early on null.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper),"strMeshObjectDimensions",AssignablePropertyType.Properties)]
        public MeshObjectProperties Props
        {
            get {
                return objectProps.GetTypedObject( typeof(MeshObjectProperties) ) as MeshObjectProperties;
            }
        }
        #endregion

        #region MeshMaterial.Transferring
        /// <summary>
        /// Each access wraps the live material list in a new proxy, so transfers act on the node's
        /// current materials.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper),"strMeshObjectMaterials",AssignablePropertyType.MaterialTransfer)]
        public MaterialProxy TransferMaterials
        {
            get {
                return new MaterialProxy( visualizationMaterials );
            }
        }
        #endregion
	}
}
