using System;
using System.IO;

using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Files
{
    #region CYGObjectWriter class

    /// <summary>
    /// Implementation of a BriveLin object data writer.
    /// </summary>
    public class CYGObjectWriter : AsyncIoBase, Public.ISceneNodeWriter, Torvolio.PrilaZo.IO.IWriter
    {
        #region Private Fields

        private Torvolio.PrilaZo.IO.FileTypeDescriptionList supportedFileTypes;
        private Torvolio.PrilaZo.IO.WriterOptions writerOptions;
        private string objectName = "";
        private Guid objectNameGuid = Guid.NewGuid();
        private int previewWidth = 64;
        private int previewHeight = 64;
        #endregion

        #region Constructors
        /// <summary>
        /// Create a new object data format writer instance.
        /// </summary>
        public CYGObjectWriter()
            : base()
        {
            this.supportedFileTypes = new Torvolio.PrilaZo.IO.FileTypeDescriptionList(1);

            this.supportedFileTypes.Add(new Torvolio.PrilaZo.IO.FileTypeDescription(ResourceHelper.GetString("strCygFileDescription"), ".cyg"));

            this.writerOptions = new Torvolio.PrilaZo.IO.WriterOptions();
            // The preview defaults to 64 by 64 from the fields above. Run reads the actual size
            // from these options, not from the fields.
            this.writerOptions.AddDefaultPreviewProperties(true, this.previewWidth, this.previewHeight);
            this.writerOptions.AddDefaultIncludeTexturesProperty(Torvolio.PrilaZo.IO.FileEmbeddingType.EmbedUsedTexturesSave);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the object name.
        /// </summary>
        public string ObjectName
        {
            get
            {
                return this.objectName;
            }
            set
            {
                this.objectName = value;
            }
        }

        /// <summary>
        /// Gets or sets the object name guid.
        /// </summary>
        public Guid ObjectNameGUID
        {
            get
            {
                return this.objectNameGuid;
            }
            set
            {
                this.objectNameGuid = value;
            }
        }
        #endregion

        #region IWriter Members

        string Torvolio.PrilaZo.IO.IWriter.Name
        {
            get
            {
                return "BriveLin Object Writer";
            }
        }
        Torvolio.PrilaZo.IO.FileTypeDescriptionList Torvolio.PrilaZo.IO.IWriter.SupportedFileTypes
        {
            get
            {
                return this.supportedFileTypes;
            }
        }
        Torvolio.PrilaZo.IO.WriterOptions Torvolio.PrilaZo.IO.IWriter.WriterOptions
        {
            get
            {
                return this.writerOptions;
            }
        }
        #endregion

        #region IObjectDataFormat Members

        bool Torvolio.CyVisu.Public.ISceneNodeWriter.AsynchronousSupport
        {
            get
            {
                return true;
            }
        }
        bool Torvolio.CyVisu.Public.ISceneNodeWriter.Write(Torvolio.CyVisu.Public.ISceneNode obj, Stream inStream, string ext)
        {
            Data.Scene = obj;
            Data.FileStream = inStream;

            // Run returns 1 on success and 0 on failure, so any nonzero result counts as written.
            // The ext argument is not used by this writer.
            if (this.Run() != 0)
                return true;

            return false;
        }
        bool Torvolio.CyVisu.Public.ISceneNodeWriter.Write(Torvolio.CyVisu.Public.ISceneNode obj, string fileName)
        {
            if (obj == null) throw new Torvolio.PrilaZo.BaseArgumentNullException("obj");
            if ((fileName == null) || (fileName == string.Empty))
                return false;

            // check if we can process the given file
            string fileExt = Path.GetExtension(fileName.ToLower());
            if ((fileExt == null) || (fileExt == string.Empty))
                return false;

            Stream inStream = null;

            try
            {
                // open stream
                inStream = new FileStream(fileName, System.IO.FileMode.Create);

                // write to stream
                bool success = (this as Torvolio.CyVisu.Public.ISceneNodeWriter).Write(obj, inStream, fileExt);

                // close stream
                inStream.Close();

                // A failed write leaves a partial file behind, so it is deleted to avoid leaving
                // an unreadable scene file on disk.
                if ((!success) && (File.Exists(fileName)))
                    File.Delete(fileName);

                return success;
            }
            catch
            {
                if (inStream != null)
                    inStream.Close();
                if (File.Exists(fileName))
                    File.Delete(fileName);

                return false;
            }
        }
        bool Torvolio.CyVisu.Public.ISceneNodeWriter.Write(Collections.ISceneNodeList objs, Stream inStream, string ext)
        {
            Data.SceneList = objs;
            Data.FileStream = inStream;

            if (this.Run() != 0)
                return true;

            return false;
        }
        bool Torvolio.CyVisu.Public.ISceneNodeWriter.Write(Collections.ISceneNodeList objs, string fileName)
        {
            if (objs == null) throw new Torvolio.PrilaZo.BaseArgumentNullException("objs");
            if ((fileName == null) || (fileName == string.Empty))
                return false;

            // check if we can process the given file
            string fileExt = Path.GetExtension(fileName.ToLower());
            if ((fileExt == null) || (fileExt == string.Empty))
                return false;

            Stream inStream = null;

            try
            {
                // open stream
                inStream = new FileStream(fileName, System.IO.FileMode.Create);

                // write to stream
                bool success = (this as Torvolio.CyVisu.Public.ISceneNodeWriter).Write(objs, inStream, fileExt);

                // close stream
                inStream.Close();

                if ((!success) && (File.Exists(fileName)))
                    File.Delete(fileName);

                return success;
            }
            catch
            {
                if (inStream != null)
                    inStream.Close();
                if (File.Exists(fileName))
                    File.Delete(fileName);

                return false;
            }
        }

        AsyncIoSink Torvolio.CyVisu.Public.ISceneNodeWriter.AsyncWrite()
        {
            return new AsyncIoSink(this);
        }
        AsyncIoSink Torvolio.CyVisu.Public.ISceneNodeWriter.AsyncWrite(AsyncIoData data)
        {
            // The given data replaces this writer's Data, so later synchronous writes on this
            // instance use it as well.
            this.Data = data;
            return new AsyncIoSink(this);
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Function to call for "Run" the object executes it's code.
        /// </summary>
        /// <returns>Result code (1: success, 0: error)</returns>
        public override int Run()
        {
            // setup requested scene node list
            Collections.ISceneNodeList objs = this.Data.SceneList;
            // When no list was set, the single Scene is wrapped in a list. If Scene is also null,
            // the list holds one null entry, which parseSceneNode skips, so an empty object is
            // written rather than an exception.
            if (objs == null)
            {
                objs = new Collections.SceneNodeList();
                objs.Add(this.Data.Scene);
            }

            // base checks
            System.IO.Stream inStream = Data.FileStream;
            if (objs == null) throw new Torvolio.PrilaZo.BaseArgumentNullException("objs");
            if (inStream == null) throw new Torvolio.PrilaZo.BaseArgumentNullException("inStream");

            // remember stream current position
            long prevStreamPos = inStream.Position;

            // set Overall maximum state to 6
            Data.OverallMaximum = 6;

            try
            {
                // prepare storage lists
                Collections.SceneNodeList nodeList = new Collections.SceneNodeList();
                Collections.SceneNodeList lightList = new Collections.SceneNodeList();
                Collections.MaterialList matList = new Collections.MaterialList();
                Collections.TextureList texList = new Collections.TextureList();
                Torvolio.PrilaZo.Globalization.DictionaryEntryList dict = new Torvolio.PrilaZo.Globalization.DictionaryEntryList();
                Torvolio.PrilaZo.IO.FileChunkList nchunkList = new Torvolio.PrilaZo.IO.FileChunkList();

                // determinate object name
                string objName = this.objectName;
                // A blank configured name falls back to the node's own name only for a single
                // node; with several nodes the name entry keeps the empty or null value.
                if ((string.IsNullOrEmpty(objName)) && (objs.Count == 1) && (objs[0] != null))
                    objName = objs[0].Name;

                // add files information to global dictionary
                Torvolio.PrilaZo.Globalization.DictionaryEntry nameEntry = new Torvolio.PrilaZo.Globalization.DictionaryEntry();
                nameEntry.EntryGuid = this.objectNameGuid;
                nameEntry.EntryValue = objName;
                dict.Add(nameEntry);
                
                // set data's current maximum state to scene node list count
                Data.CurrentMaximum = objs.Count;

                // run through all requested scene nodes
                foreach (Public.ISceneNode scNode in objs)
                {
                    // parse this scene node
                    this.parseSceneNode(scNode, nodeList, lightList, matList, texList, dict, nchunkList);

                    // increment data's current maximum state
                    Data.Step();

                    this.FireStatusTick(Torvolio.PrilaZo.Threading.ThreadBaseState.InCycle);
                }

                // increment data's overall maximum state 
                Data.StepOverall();

                this.FireStatusTick(Torvolio.PrilaZo.Threading.ThreadBaseState.InCycle);

                // open a CygFile instance
                using (Torvolio.PrilaZo.IO.TorvolioFile cyg_file = new Torvolio.PrilaZo.IO.TorvolioFile())
                {
                    cyg_file.Header.Signature = Torvolio.PrilaZo.IO.TorvolioChunkIDs.CYG_CHUNK_ID_FILEHEAD;
                    cyg_file.Header.VersionHigh = 1;
                    cyg_file.Header.VersionLow = 0;

                    // create file chunk and add scene infos
                    Torvolio.PrilaZo.IO.FileChunk fChunk = Torvolio.CyVisu.Files.CygFile.CreateGeometryHeaderChunk(objs, nodeList.Count, lightList.Count, matList.Count, texList.Count, objName, this.objectNameGuid);
                    cyg_file.Chunks.Add(fChunk);

                    // set data's current maximum state to scene node list count
                    Data.CurrentMaximum = nodeList.Count;

                    // run through complete node list of scene node
                    for (int i = 0; i < nodeList.Count; i++)
                    {
                        this.FireStatusTick(Torvolio.PrilaZo.Threading.ThreadBaseState.InCycle);

                        // create file chunk and add object scene node infos
                        fChunk = Torvolio.CyVisu.Files.CygFile.CreateGeometryDataChunk(nodeList[i]);
                        cyg_file.Chunks.Add(fChunk);

                        // increment data's current maximum state
                        Data.Step();
                    }

                    // increment data's overall maximum state 
                    Data.StepOverall();

                    // set data's current maximum state to light node list count
                    Data.CurrentMaximum = lightList.Count;

                    // run through complete light node list
                    for (int i = 0; i < lightList.Count; i++)
                    {
                        this.FireStatusTick(Torvolio.PrilaZo.Threading.ThreadBaseState.InCycle);

                        // create file chunk and add light information
                        fChunk = Torvolio.CyVisu.Files.CygFile.CreateLightChunk(lightList[i] as ILightNode);
                        cyg_file.Chunks.Add(fChunk);
                        
                        // increment data's current maximum state
                        Data.Step();
                    }

                    // increment data's overall maximum state 
                    Data.StepOverall();

                    this.FireStatusTick(Torvolio.PrilaZo.Threading.ThreadBaseState.InCycle);
      
                    // set data's current maximum state to material list count
                    Data.CurrentMaximum = matList.Count;

                    // run through complete material list
                    for (int i = 0; i < matList.Count; i++)
                    {
                        this.FireStatusTick(Torvolio.PrilaZo.Threading.ThreadBaseState.InCycle);

                        // create file chunk and add material
                        fChunk = Torvolio.CyVisu.Files.CygFile.CreateMaterialChunk(matList[i]);
                        cyg_file.Chunks.Add(fChunk);

                        // increment data's current maximum state
                        Data.Step();
                    }

                    // increment data's overall maximum state 
                    Data.StepOverall();

                    this.FireStatusTick(Torvolio.PrilaZo.Threading.ThreadBaseState.InCycle);
                    
                    // set data's current maximum state to texture list count
                    Data.CurrentMaximum = texList.Count;

                    // run through complete texture list
                    for (int i = 0; i < texList.Count; i++)
                    {
                        this.FireStatusTick(Torvolio.PrilaZo.Threading.ThreadBaseState.InCycle);

                        // create file chunk and add texture
                        fChunk = Torvolio.CyVisu.Files.CygFile.CreateTextureChunk(texList[i], Torvolio.PrilaZo.IO.FileEmbeddingType.EmbedUsedTextures);
                        cyg_file.Chunks.Add(fChunk);

                        // increment data's current maximum state
                        Data.Step();
                    }

                    // create global dictionary chunks
                    foreach (Torvolio.PrilaZo.Globalization.DictionaryEntryList dics in Torvolio.PrilaZo.Globalization.Dictionary.SplitListByLocale(dict))
                    {
                        // create and add string chunk
                        fChunk = Torvolio.PrilaZo.IO.TorvolioFile.CreateStringChunk(dics[0].EntryCultureLCID, dics);
                        cyg_file.Chunks.Add(fChunk);
                    }

                    // create snap points chunk
                    fChunk = Torvolio.CyVisu.Files.CygFile.CreateSnapPointsChunk(nodeList, lightList);

                    // add chunk if not null
                    if (fChunk != null)
                        cyg_file.Chunks.Add(fChunk);

                    // The option is stored as an object and unboxed, so it must hold a bool;
                    // PreviewWidth and PreviewHeight must likewise hold ints.
                    if ((bool)this.writerOptions["WithPreview"])
                    {
                        // A preview failure is swallowed so the file is still written without a
                        // preview chunk.
                        System.Drawing.Bitmap preview = null;
                        try
                        {
                            // create preview
                            preview = Public.SceneManager.CreatePreviewForObject(objs, (int)this.writerOptions["PreviewWidth"], (int)this.writerOptions["PreviewHeight"]);
                            
                            // create and add preview chunk
                            fChunk = Torvolio.PrilaZo.IO.TorvolioFile.CreatePreviewChunk(preview, objName);
                            cyg_file.Chunks.Add(fChunk);
                        }
                        catch
                        {
                        }
                        finally
                        {
                            // dispose preview
                            if (preview != null)
                                preview.Dispose();
                        }
                    }

                    // increment data's overall maximum state 
                    Data.StepOverall();

                    this.FireStatusTick(Torvolio.PrilaZo.Threading.ThreadBaseState.InCycle);

                    // set data's current maximum state to node attributes list count
                    Data.CurrentMaximum = nchunkList.Count;

                    // add non visual attribute chunks
                    foreach (Torvolio.PrilaZo.IO.FileChunk chnk in nchunkList)
                    {
                        cyg_file.Chunks.Add(chnk);

                        // increment data's current maximum state
                        Data.Step();
                    }

                    // write file
                    cyg_file.Write(inStream);
                }

                // increment data's overall maximum state
                Data.StepOverall();

                this.FireStatusTick(Torvolio.PrilaZo.Threading.ThreadBaseState.InCycle);

                // write back success
                return 1;
            }
            catch
            { 
                // write back error
                inStream.Position = prevStreamPos;
                
                return 0;
            }
            finally
            {
                // full progress bar
                this.FireStatusTick(Torvolio.PrilaZo.Threading.ThreadBaseState.Exiting);   
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Walks the subtree depth first, skipping hidden and internal nodes together with all
        /// their children, so nothing below such a node is exported. Lights and other nodes go to
        /// separate lists, and materials are added only once by IndexOf identity.
        /// </summary>
        private void parseSceneNode(Public.ISceneNode sceneNode, Collections.SceneNodeList nodes, Collections.SceneNodeList lights, Collections.MaterialList mats, Collections.TextureList texs, Torvolio.PrilaZo.Globalization.DictionaryEntryList dict, Torvolio.PrilaZo.IO.FileChunkList nchunks)
        {
            // check if we got a scene node
            if (sceneNode == null)
                return;

            if (!sceneNode.Visible)
                return;

            // skip all internal scene nodes
            // they are not exported
            if (sceneNode.IsInternal)
                return;

            // sort light nodes
            if (sceneNode is ILightNode)
                lights.Add(sceneNode);
            else
                nodes.Add(sceneNode);

            // add dictionary information
            dict.AddRange(Torvolio.PrilaZo.Globalization.Dictionary.GetEntries(sceneNode.NameGUID));

            // check for any material
            IDisplayList dispList = sceneNode.DisplayList;
            if (dispList != null)
            {
                IMaterial mat = dispList.Material;
                if (mat != null)
                {
                    // A material already collected is skipped entirely, so its name entries and
                    // textures are gathered only the first time it is met; a texture shared by
                    // several materials is still listed once.
                    if (mats.IndexOf(mat) < 0)
                    {
                        // append material to list
                        mats.Add(mat);

                        // add dictionary information
                        dict.AddRange(Torvolio.PrilaZo.Globalization.Dictionary.GetEntries(mat.NameGUID));

                        // check for basetexture
                        ITexture tex = mat.BaseTexture;
                        if (tex != null)
                        {
                            // append texture to list
                            if (texs.IndexOf(tex) < 0)
                                texs.Add(tex);
                        }

                        // check for normalmap
                        tex = mat.NormalMap;
                        if (tex != null)
                        {
                            // append texture to list
                            if (texs.IndexOf(tex) < 0)
                                texs.Add(tex);
                        }
                    }
                }
            }

            // add each non visual chunk to chunk list
            foreach (Torvolio.PrilaZo.IO.FileChunk chunk in sceneNode.NonVisualChunks)
            {
                nchunks.Add(chunk);
            }
            
            // go down the tree
            int i, count = sceneNode.ChildCount;
            for (i = 0; i < count; i++)
                this.parseSceneNode(sceneNode.GetChild(i), nodes, lights, mats, texs, dict, nchunks);
        }

        #endregion
    }
    #endregion
}
