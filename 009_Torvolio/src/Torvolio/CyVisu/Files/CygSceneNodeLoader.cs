/*
 * Turns a CYG chunked file, given as a path, a network location or a stream, into a scene graph
 * node. The path-based Load opens the source, downloading network files into memory first, and
 * passes the stream on; Load(Stream) and the asynchronous Run both end in node_Load. node_Load
 * reads every chunk once, collecting the header, materials, textures, geometry, lights, snap
 * points, string tables and any other chunks into one SceneLoadState. It then links textures to
 * materials, parents nodes by GUID, assigns materials, snap points and localized names, and
 * returns either the single root node or a new group node holding all roots. Exceptions raised
 * once loading has started are caught and give a null result, and progress is reported through
 * Data and FireStatusTick.
 */
namespace Torvolio.CyVisu.Files
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Net;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Collections;
    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.Globalization;
    using Torvolio.PrilaZo.IO;
    using Torvolio.PrilaZo.Threading;
    using Torvolio.CyVisu.SceneGraph;
    using Torvolio.CyVisu.Public;

    /// <summary>
    /// Handles loading a CYG (CygFile) into the Visualization.
    /// </summary>
    /// <remarks>Defines load functions for CYG files</remarks>
    public class CygSceneNodeLoader : AsyncIoBase, ISceneNodeLoader, ILoader, ILoaderPreviewProvider, ITorvolioLoader
    {
        #region --- type members ---

        /// <summary>
        /// Contains internal information about a CYG material.
        /// </summary>
        private struct CYGMaterialData
        {
            /// <summary>
            /// The decoded material, filled from a material chunk; mat is the only non-GUID member.
            /// </summary>
            public IMaterial mat;
            /// <summary>
            /// matID is what objects refer to, texID and nrmID are matched against texture GUIDs,
            /// and nameID keys the material's entries in the string table.
            /// </summary>
            public Guid matID, texID, nrmID, nameID;
        }

        /// <summary>
        /// Contains internal information about a CYG object.
        /// </summary>
        private struct CYGObjectData
        {
            /// <summary>
            /// The decoded node from a geometry or light chunk; after linking, its Parent is set
            /// from parentID.
            /// </summary>
            public ISceneNode obj;
            /// <summary>
            /// parentID is looked up among the objID values of every object and light; an unmatched
            /// or empty one leaves the node as a root.
            /// </summary>
            public Guid objID, matID, nameID, parentID;
        }
        /// <summary>
        /// Contains internal information about a CYG texture.
        /// </summary>
        private struct CYGTextureData
        {
            /// <summary>
            /// A decoded texture; only texture chunks that decoded to a non-null texture are kept.
            /// </summary>
            public ITexture tex;
            /// <summary>
            /// Compared with a material's texID and nrmID during material linking.
            /// </summary>
            public Guid texID;
        }

        /// <summary>
        /// Everything gathered during the chunk pass, shared by readHeaderChunk and node_Load. The
        /// arrays are sized from the header counts and the counts then serve as fill indices, so
        /// the header chunk must come before any material, texture, geometry or light chunk;
        /// otherwise the arrays are still null and the load fails.
        /// </summary>
        private class SceneLoadState
        {
            /// <summary>
            /// Copied from the file header; neither version field is read again in this file.
            /// </summary>
            public byte versionHigh;
            public byte versionLow;
            public uint globalFlags;
            /// <summary>
            /// After the chunk pass, each count holds how many entries were actually filled, which
            /// can be less than the array length.
            /// </summary>
            public uint materialCount;
            public CYGMaterialData[] materials;
            public uint textureCount;
            public CYGTextureData[] textures;
            public uint objectCount;
            public CYGObjectData[] objects;
            public uint lightCount;
            public CYGObjectData[] lights;
            public string name = "";
            public Guid nameID = Guid.Empty;
            public BoundingBox bounds;
            public Matrix4 matrix;
            public double defaultZ;
            /// <summary>
            /// Bits 1, 2, 4 and 8 choose the drop mode of the returned node.
            /// </summary>
            public uint featureFlags;
            /// <summary>
            /// Parallel to SnapPointObjects: slot j holds the points of the node whose GUID is
            /// SnapPointObjects[j].
            /// </summary>
            public Vector3List[] SnapPoints;
            public Guid[] SnapPointObjects;
            /// <summary>
            /// Built from every string chunk in file order, later chunks appended to the first.
            /// </summary>
            public DictionaryEntryList stringTable;
            /// <summary>
            /// Copies of the chunks this loader does not interpret, which are passed on to the
            /// returned node.
            /// </summary>
            public FileChunkList NonVisualChunks;
        }
        #endregion

        #region --- exposed members ---

        #region --- Properties ---

        #region --- Interface implementation ---

        #region --- ILoader ---

        string ILoader.Name
        {
            get
            {
                return "BriveLin Object Loader";
            }
        }
        /// <summary>
        /// The list is built once in the constructor.
        /// </summary>
        FileTypeDescriptionList ILoader.SupportedFileTypes
        {
            get
            {
                return this.fileTypes;
            }
        }

        #endregion

        #region --- ITorvolioLoader ---

        /// <summary>
        /// Reports the file-head chunk ID and version 1.0 as this loader's format identity.
        /// </summary>
        public FourCC Signature
        {
            get
            {
                return TorvolioChunkIDs.CYG_CHUNK_ID_FILEHEAD;
            }
        }

        public int VersionHigh
        {
            get
            {
                return 1;
            }
        }

        public int VersionLow
        {
            get
            {
                return 0;
            }
        }
        #endregion
        #endregion
        #endregion

        #region --- Methods ---

        #region --- Interface implementation ---

        #region --- ILoader ---
        /// <summary>
        /// Delegates to the shared chunked-file preview code with the CYG file type.
        /// </summary>
        public PreviewInfo CreatePreviewInfo(string file)
        {
            return TorvolioFile.CreatePreviewInfo(file, CyFileType.Cyg);
        }

        #endregion

        #region ISceneNodeLoader
        /// <summary>
        /// Asynchronous loads go through AsyncLoad and then Run.
        /// </summary>
        bool ISceneNodeLoader.AsynchronousSupport
        { 
            get{ return true; } 
        }

        /// <summary>
        /// Local paths are opened read-only with shared read access, and network paths are fetched
        /// completely into memory. A missing local file and any exception both give null, so a
        /// caller cannot tell the two apart.
        /// </summary>
        ISceneNode ISceneNodeLoader.Load(string fileName)
        {
            Stream inFile = null;
            try
            {
                if(PathListItem.IsNetworkPath(fileName))
                {
                    WebRequest webrequest = WebRequest.Create(fileName);
                    // WebRequest.Timeout is in milliseconds, so the request is given two seconds
                    // to respond.
                    webrequest.Timeout = 2000;
                    using (WebResponse webresponse = webrequest.GetResponse())
                    {
                        // The memory copy gives node_Load a stream whose Length and Position it
                        // can read and set, as it does for progress and for rewinding on failure.
                        inFile = new MemoryStream();

                        using (Stream streamRead = webresponse.GetResponseStream())
                        {
                            Byte[] buffer = new Byte[4096];

                            int bytesRead;
                            do
                            {
                                // The last read returns 0, writes nothing and ends the loop.
                                bytesRead = streamRead.Read(buffer, 0, 4096);
                                inFile.Write(buffer, 0, bytesRead);
                            }
                            while(bytesRead > 0);
                        }
                    }

                    // Writing left the position at the end; node_Load starts reading from the
                    // current position.
                    inFile.Seek(0, SeekOrigin.Begin);
                }
                else
                {
                    if(!File.Exists(fileName))
                    {
                        return null;
                    }
                    inFile = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
                }

                // node_Load does not close a stream it did not open itself, so the stream is
                // closed here on both paths.
                ISceneNode s = ((ISceneNodeLoader)this).Load(inFile);
                inFile.Close();
                return s;
            }
            catch(Exception)
            {
                if(inFile != null)
                {
                    inFile.Close();
                }
                return null;
            }
        }
        /// <summary>
        /// Uses whatever Data is already assigned to this loader, which Run later reads.
        /// </summary>
        AsyncIoSink ISceneNodeLoader.AsyncLoad()
        {
            return new AsyncIoSink(this as ISceneNodeLoader);
        }
        AsyncIoSink ISceneNodeLoader.AsyncLoad(AsyncIoData data)
        {
            // Data must be set before the sink is created so that Run reads this file's stream or
            // file name.
            this.Data = data;
            return new AsyncIoSink(this as ISceneNodeLoader);
        }
        ISceneNode ISceneNodeLoader.Load(Stream inStream)
        {
            return node_Load(inStream, false);
        }
        #endregion ISceneNodeLoader
        #endregion

        #endregion

        #endregion

        #region Constructor
        /// <summary>
        /// Initialize a new instance of the <see cref="CygSceneNodeLoader"/> class.
        /// </summary>
        public CygSceneNodeLoader()
        {
            // Exactly one file type, the .cyg extension, with a description taken from the
            // resource strings.
            this.fileTypes = new FileTypeDescriptionList(1);
            this.fileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strCygFileDescription"), ".cyg"));
        }

        #endregion

        #region Callback Functions

        /// <summary>
        /// <see cref="AsyncIoBase.Run"/>
        /// </summary>
        public override int Run()
        {
            // The result is not returned here; node_Load stores a successful result in Data.Scene.
            // Run returns 0 whether or not the load succeeded.
            node_Load(this.Data.FileStream, true);
            return 0;
        }

        #endregion

        #region Functions
        /// <summary>
        /// Header layout as read: 16-byte name GUID, length-prefixed string, 32-bit global flags,
        /// four 16-bit counts (materials, textures, objects, lights), six doubles of bounds,
        /// sixteen matrix doubles, the default Z and 32-bit feature flags. Any read error gives
        /// false, and the chunk is closed in every case.
        /// </summary>
        private bool readHeaderChunk(FileChunk gh, SceneLoadState data)
        {
            try
            {
                BinaryReader reader = gh.OpenRead();
                try
                {
                    data.nameID = new Guid(reader.ReadBytes(16));
                    data.name = reader.ReadString();
                    data.globalFlags = reader.ReadUInt32();
                    // Counts are stored as 16-bit values, so each kind is limited to 65535
                    // entries.
                    data.materialCount = reader.ReadUInt16();
                    data.textureCount = reader.ReadUInt16();
                    data.objectCount = reader.ReadUInt16();
                    data.lightCount = reader.ReadUInt16();

                    data.materials = new CYGMaterialData[data.materialCount];
                    data.textures = new CYGTextureData[data.textureCount];
                    data.objects = new CYGObjectData[data.objectCount];
                    data.lights = new CYGObjectData[data.lightCount];

                    // Resetting the counts after sizing the arrays turns them into the next free
                    // index; a header with 3 materials gives an array of 3 and a count of 0.
                    data.materialCount = 0;
                    data.textureCount = 0;
                    data.objectCount = 0;
                    data.lightCount = 0;
                    data.bounds = new BoundingBox();
                    // The six doubles are passed to AddBox in the order they are read.
                    data.bounds.AddBox(
                        reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble(),
                        reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble()
                    );
                    data.matrix = new Matrix4();
                    // The sixteen values fill the matrix by index 0 through 15 in file order.
                    for(int i = 0; i < 16; i++)
                    {
                        data.matrix[i] = reader.ReadDouble();
                    }
                    data.defaultZ = reader.ReadDouble();
                    data.featureFlags = reader.ReadUInt32();
                }
                finally
                {
                    gh.Close();
                }
                return true;
            }
            catch(Exception)
            {
                return false;
            }
        }
        /// <summary>
        /// When fireEvents is false, progress is still stepped and ticks still fire; the flag is
        /// not consulted in this method.
        /// </summary>
        private ISceneNode node_Load(Stream inStream, bool fireEvents)
        {
            var bOpenedLocal = false;
            // With no stream given, the file named in Data is opened here and closed again by this
            // method.
            if(inStream == null)
            {
                inStream = new FileStream(Data.FileName, FileMode.Open, FileAccess.Read, FileShare.Read);
                bOpenedLocal = inStream != null;
            }
            if(inStream == null)
            {
                throw new BaseArgumentNullException(("inStream"));
            }

            // Kept so that a caller's stream can be rewound to where it was if the load fails.
            long OpenPos = inStream.Position;
            try
            {
                SceneLoadState data = new SceneLoadState();

                Data.OverallMaximum = 4; // Chunks, Materials, Objects, Lights
                // For the chunk stage the maximum is the stream length in bytes, while Step is
                // called once per chunk.
                Data.CurrentMaximum = (int)inStream.Length;

                using(TorvolioFile inFile = new TorvolioFile())
                {
                    // A failed chunked read becomes an exception that the catch below turns into a
                    // null result.
                    if(!((ChunkedFile)inFile).Read(inStream))
                    {
                        throw new BaseException(string.Empty);
                    }
                    data.versionHigh = (byte)inFile.Header.VersionHigh;
                    data.versionLow = (byte)inFile.Header.VersionLow;

                    foreach(FileChunk chunk in ((ChunkedFile)inFile).Chunks)
                    {
                        Data.Step();
                        FireStatusTick(ThreadBaseState.Run);

                        // Chunks are handled in file order; each kind fills the next free slot of
                        // its array.
                        if(chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_GEOHEAD)
                        {
                            if(!readHeaderChunk(chunk, data))
                            {
                                throw new BaseException(string.Empty);//failed to read header
                            }
                        }
                        else if(chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_GEODATA)
                        {
                            // A geometry chunk beyond the header's object count indexes past the
                            // array; that exception and a null decode both end the load with null.
                            data.objects[data.objectCount].obj = CygFile.DecodeGeometryNode(chunk, out data.objects[data.objectCount].objID, out data.objects[data.objectCount].parentID, out data.objects[data.objectCount].nameID, out data.objects[data.objectCount].matID, false);
                            if(data.objects[data.objectCount].obj == null)
                            {
                                throw new BaseException(string.Empty);
                            }
                            data.objectCount++;
                        }
                        else if(chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_LIGHT)
                        {
                            // For lights the decoder returns nameID before parentID, the reverse
                            // of the geometry decoder.
                            data.lights[data.lightCount].obj = CygFile.DecodeLightChunk(chunk, out data.lights[data.lightCount].objID, out data.lights[data.lightCount].nameID, out data.lights[data.lightCount].parentID, false);
                            if(data.lights[data.lightCount].obj == null)
                            {
                                throw new BaseException(string.Empty);
                            }
                            data.lightCount++;
                        }
                        else if(chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_MATERIAL)
                        {
                            bool hasTransparency;
                            // The transparency result is not used by this loader.
                            data.materials[data.materialCount].mat = CygFile.DecodeMaterialChunk(chunk, out data.materials[data.materialCount].matID, out data.materials[data.materialCount].texID, out data.materials[data.materialCount].nrmID, out data.materials[data.materialCount].nameID, false, out hasTransparency);
                            if(data.materials[data.materialCount].mat == null)
                            {
                                throw new BaseException(string.Empty);
                            }
                            data.materialCount++;
                        }
                        else if(chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_TEXTURE)
                        {
                            // A texture that fails to decode is skipped without failing the load,
                            // and its slot is reused by the next texture.
                            data.textures[data.textureCount].tex = CygFile.DecodeTextureChunk(chunk, out data.textures[data.textureCount].texID, false);
                            if(data.textures[data.textureCount].tex != null)
                            {
                                data.textureCount++;
                            }
                        }
                        else if(chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_SNAPPOINTS)
                        {
                            // The slot count is the number of objects and lights decoded so far; a
                            // second snap chunk replaces the first.
                            data.SnapPoints = CygFile.DecodeSnapPointsChunk(chunk, (int)data.objectCount + (int)data.lightCount, out data.SnapPointObjects);
                        }
                        else if(chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_STRINGS)
                        {
                            // Entries are not deduplicated; every entry is checked during name
                            // registration.
                            var list = TorvolioFile.DecodeStringChunk(chunk);
                            if(data.stringTable == null)
                            {
                                data.stringTable = list;
                            }
                            else
                            {
                                data.stringTable.AddRange(list);
                            }
                        }
                        else if(chunk.ChunkID != TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW)
                        {
                            if(data.NonVisualChunks == null)
                            {
                                data.NonVisualChunks = new FileChunkList();
                            }
                            data.NonVisualChunks.Add((FileChunk)(chunk.Clone()));
                        }
                    }
                }

                // Second stage: textures and names are attached to each material.
                Data.StepOverall();
                Data.CurrentMaximum = (int)data.materialCount;

                // The first texture whose GUID matches texID becomes the base texture and the
                // first matching nrmID the normal map; unmatched or empty GUIDs leave the material
                // unchanged.
                for(int i = 0; i < data.materialCount; i++)
                {
                    Data.Step();
                    FireStatusTick(ThreadBaseState.Run);
                    if(data.materials[i].texID != Guid.Empty)
                    {
                        for(int j = 0; j < data.textureCount; j++)
                        {
                            if(data.textures[j].texID == data.materials[i].texID)
                            {
                                data.materials[i].mat.BaseTexture = data.textures[j].tex;
                                break;
                            }
                        }
                    }
                    if(data.materials[i].nrmID != Guid.Empty)
                    {
                        for(int j = 0; j < data.textureCount; j++)
                        {
                            if(data.textures[j].texID == data.materials[i].nrmID)
                            {
                                data.materials[i].mat.NormalMap = data.textures[j].tex;
                                break;
                            }
                        }
                    }
                    // Every string entry with the material's nameID is added under the material's
                    // own NameGUID with its culture, so a name stored for two cultures adds two
                    // entries.
                    if(data.stringTable != null)
                    {
                        foreach(DictionaryEntry d in data.stringTable)
                        {
                            if(d.EntryGuid == data.materials[i].nameID)
                            {
                                Dictionary.AddEntry(data.materials[i].mat.NameGUID, d.EntryValue, d.EntryCultureLCID);
                            }
                        }
                    }
                }

                // Third stage: each object is parented, given its material, snap points and names.
                Data.StepOverall();
                for(int i = 0; i < data.objectCount; i++)
                {
                    FireStatusTick(ThreadBaseState.Run);
                    ISceneNode s = data.objects[i].obj;
                    Guid parentID = data.objects[i].parentID;

                    // Other objects are searched before lights and the first match wins.
                    bool found = false;
                    for(int j = 0; j < data.objectCount; j++)
                    {
                        // An object whose parentID equals its own objID does not become its own
                        // parent.
                        if((i != j) && (parentID == data.objects[j].objID)) // check if there is an object with my parent id...
                        {
                            s.Parent = data.objects[j].obj; //...then add me to his child list
                            found = true;
                            break;
                        }
                    }
                    if(!found)
                    {
                        for(int j = 0; j < data.lightCount; j++)
                        {
                            if(parentID == data.lights[j].objID) // check if there is a light with my parent id...
                            {
                                s.Parent = data.lights[j].obj; //...then add me to his child list
                                found = true;
                                break;
                            }
                        }
                    }
                    // With no match the node is left parentless, which makes it a root in the
                    // count below.
                    if(!found)
                    {
                        s.Parent = null;
                    }

                    // An empty matID leaves the display list's material as it is; a matID with no
                    // decoded material falls back to the default material. Nodes without a display
                    // list are skipped.
                    if(data.objects[i].matID != Guid.Empty)
                    {
                        IDisplayList list = s.DisplayList;
                        if(list != null)
                        {
                            found = false;
                            for(int j = 0; j < data.materialCount; j++)
                            {
                                if(data.objects[i].matID == data.materials[j].matID)
                                {
                                    list.Material = data.materials[j].mat;
                                    found = true;
                                    break;
                                }
                            }
                            if(!found)
                            {
                                list.Material = SceneManager.DefaultMaterial;
                            }
                        }

                    }

                    //Snap points
                    if(data.SnapPoints != null)
                    {
                        // Snap point slots line up with the objects and lights decoded before the
                        // snap chunk. Every slot whose GUID matches adds its points. They are all the
                        // object's points: they replace those a parametric object made when its
                        // material was set above (a box's corners, written with it).
                        s.SnapPoints.Clear();
                        for(int j = 0; j < data.objectCount + data.lightCount; j++)
                        {
                            if((data.SnapPointObjects[j] == data.objects[i].objID) && (data.SnapPoints[j] != null))
                            {
                                foreach(Vector3 snapPoints in data.SnapPoints[j])
                                {
                                    s.SnapPoints.Add(snapPoints);
                                }
                            }
                        }
                    }
                    if(data.stringTable != null)
                    {
                        foreach(DictionaryEntry d in data.stringTable)
                        {
                            if(d.EntryGuid == data.objects[i].nameID)
                            {
                                Dictionary.AddEntry(data.objects[i].obj.NameGUID, d.EntryValue, d.EntryCultureLCID);
                            }
                        }
                    }
                }

                // Fourth stage: lights are parented the same way, searching objects first and then
                // lights.
                Data.StepOverall();
                for(int i = 0; i < data.lightCount; i++)
                {
                    FireStatusTick(ThreadBaseState.Run);
                    ISceneNode s = data.lights[i].obj;
                    Guid parentID = data.lights[i].parentID;

                    bool found = false;
                    for(int j = 0; j < data.objectCount; j++)
                    {
                        if(parentID == data.objects[j].objID) // check if there is an object with my parent id...
                        {
                            s.Parent = data.objects[j].obj; //...then add me to his child list
                            found = true;
                            break;
                        }
                    }
                    if(!found)
                    {
                        for(int j = 0; j < data.lightCount; j++)
                        {
                            if(parentID == data.lights[j].objID) // check if there is a light with my parent id...
                            {
                                s.Parent = data.lights[j].obj; //...then add me to his child list
                                found = true;
                                break;
                            }
                        }
                    }
                    if(!found)
                    {
                        s.Parent = null;
                    }
                    // Unlike objects, a light's existing snap points are not cleared, so matching
                    // slots are appended to them.
                    if(data.SnapPoints != null)
                    {
                        for(int j = 0; j < data.objectCount + data.lightCount; j++)
                        {
                            if((data.SnapPointObjects[j] == data.lights[i].objID) && (data.SnapPoints[j] != null))
                            {
                                foreach(Vector3 snapPoints in data.SnapPoints[j])
                                {
                                    s.SnapPoints.Add(snapPoints);
                                }
                            }
                        }
                    }
                    if(data.stringTable != null)
                    {
                        foreach(DictionaryEntry d in data.stringTable)
                        {
                            if(d.EntryGuid == data.lights[i].nameID)
                            {
                                Dictionary.AddEntry(data.lights[i].obj.NameGUID, d.EntryValue, d.EntryCultureLCID);
                            }
                        }
                    }
                }


                // objectCount should not be null or empty here
                if((data.objects == null) || (data.objects.Length == 0))
                {

                    // Reached when no header chunk was read or the header declared zero objects;
                    // the check is on the array length, not the filled count.
                    if(bOpenedLocal)
                    {
                        inStream.Close();
                    }
                    return null;
                }
                // objectCount should not be null here please
                int nRoots = 0;
                int rootIndex = 0;
                // Only objects are counted as roots; rootIndex ends on the last parentless object.
                for(int i = 0; i < data.objectCount; i++)
                {
                    if(data.objects[i].obj.Parent == null)
                    {
                        nRoots++;
                        rootIndex = i;
                    }
                }
                // nRoots should not be 0 here please
                if(nRoots == 0)
                {
                    // For example, two objects naming each other as parent leave no root, and the
                    // exception gives a null result.
                    throw new BaseException(string.Empty);
                }
                // root.Count > 1 indicates a group node
                if(nRoots == 1)
                {
                    // The single root is returned itself; it receives the default Z, drop mode and
                    // extra chunks, but not the header name.
                    data.objects[rootIndex].obj.DefaultZ = data.defaultZ;
                    // The lowest set bit wins: flags 6 (bits 2 and 4) give Floor. With none of the
                    // four bits set, the node keeps its current drop mode.
                    if((data.featureFlags & 1u) == 1u)
                    {
                        data.objects[rootIndex].obj.DropMode = DropMode.Fixed;
                    }
                    else if((data.featureFlags & 2u) == 2u)
                    {
                        data.objects[rootIndex].obj.DropMode = DropMode.Floor;
                    }
                    else if((data.featureFlags & 4u) == 4u)
                    {
                        data.objects[rootIndex].obj.DropMode = DropMode.Ceiling;
                    }
                    else if((data.featureFlags & 8u) == 8u)
                    {
                        data.objects[rootIndex].obj.DropMode = DropMode.None;
                    }
                    if(data.NonVisualChunks != null)
                    {
                        foreach(FileChunk c in data.NonVisualChunks)
                        {
                            // Each chunk is cloned again so the node gets its own copy.
                            data.objects[rootIndex].obj.NonVisualChunks.Add((FileChunk)(c.Clone()));
                        }
                    }
                    if(bOpenedLocal)
                    {
                        inStream.Close();
                    }
                    // Stored in Data as well, which is where an asynchronous caller of Run finds
                    // the result.
                    Data.Scene = data.objects[rootIndex].obj;
                    return Data.Scene;
                }
                else
                {
                    // Every parentless object is placed under the new group; parentless lights are
                    // not attached to it.
                    IGroupNode gn = SceneManager.CreateGroupNode();
                    for(int i = 0; i < data.objectCount; i++)
                    {
                        if(data.objects[i].obj.Parent == null)
                        {
                            data.objects[i].obj.Parent = gn;
                        }
                    }
                    gn.DefaultZ = data.defaultZ;
                    // The group takes the name read from the header chunk.
                    gn.Name = data.name;
                    // Zfix
                    if((data.featureFlags & 1u) == 1u)
                    {
                        gn.DropMode = DropMode.Fixed;
                    }
                    else if((data.featureFlags & 2u) == 2u)
                    {
                        gn.DropMode = DropMode.Floor;
                    }
                    else if((data.featureFlags & 4u) == 4u)
                    {
                        gn.DropMode = DropMode.Ceiling;
                    }
                    else if((data.featureFlags & 8u) == 8u)
                    {
                        gn.DropMode = DropMode.None;
                    }
                    if(data.NonVisualChunks != null)
                    {
                        foreach(FileChunk c in data.NonVisualChunks)
                        {
                            gn.NonVisualChunks.Add((FileChunk)(c.Clone()));
                        }
                    }

                    if(bOpenedLocal)
                    {
                        inStream.Close();
                    }

                    Data.Scene = gn;
                    return Data.Scene;
                }
            }
            catch(Exception)
            {
                // A stream opened here is closed; a caller's stream is rewound to its starting
                // position. Data.Scene is not set on this path.
                if(bOpenedLocal)
                {
                    inStream.Close();
                }
                else
                {
                    inStream.Position = OpenPos;
                }

                return null;
            }
            finally
            {
                // Runs on every return, including the null result for an empty object list, to
                // close the progress and signal Idle.
                Data.StepOverall();
                FireStatusTick(ThreadBaseState.Idle);
            }
        }
        #endregion

        #region Variables

        /// <summary>
        /// Filled in the constructor and returned through ILoader.SupportedFileTypes.
        /// </summary>
        private FileTypeDescriptionList fileTypes;

        #endregion
    }
}
