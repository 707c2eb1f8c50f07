/*
 * Reads and writes layout library files: a TorvolioFile whose header carries the "LAYO" signature
 * and version 0.1, holding a length-prefixed serialized BaseLayoutProperties chunk plus material,
 * texture, string and optional preview chunks. LayoutWriter serializes the properties and collects
 * the materials, textures and strings of the layout's materials into chunks; LayoutLoader decodes
 * those chunks, runs post processing, and then lets the materials rebuild their references. Both
 * set the shared serialization context (current loader or writer, file version) for the call and
 * restore the backed-up context in finally. Errors are logged and reported as null or false rather
 * than thrown to the caller.
 */
namespace Torvolio.CaltaRa.Elements.Layer
{
	using System;
	using System.IO;
    using System.Runtime.Serialization;
	using Torvolio.CyCore;
    using Torvolio.CyCore.Serialization;
    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.Globalization;
    using Torvolio.PrilaZo.IO;
    using Torvolio.PrilaZo.Serialization;
    using Torvolio.CyVisu.Collections;
    using Torvolio.CyVisu.Files;
    using Torvolio.CyVisu.Public;
    using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;

    #region class LayoutLoader

    /// <summary>
    /// The Loader for loading layout libraries
    /// </summary>
    public class LayoutLoader : ILayoutLoader
    {
        #region - Fields -

        /// <summary>
        /// Holds the one ".layout" type this loader offers.
        /// </summary>
        readonly FileTypeDescriptionList m_fileTypeDescriptions;
        /// <summary>
        /// Filled from material and string chunks during a load and cleared at the start of each
        /// Load.
        /// </summary>
        readonly PostProcessData m_postProcData = new PostProcessData();

        #endregion	// Fields

        #region - Constructors -

        public LayoutLoader()
        {
            m_fileTypeDescriptions = new FileTypeDescriptionList(1);

            // Same description and extension as LayoutWriter registers.
            m_fileTypeDescriptions.Add(new FileTypeDescription(ResourceHelper.GetString("strLayoutFileDescription"), ".layout"));
        }

        #endregion	// Constructors

        #region - IPlugIn Members -

        public virtual string Name
        {
            get {
                return "Torvolio Layout Loader";
            }
        }

        #endregion	// IPlugIn Members

        #region - IPreviewInfoCreator Members -

        public PreviewInfo CreatePreviewInfo(string file)
        {
            // Builds the preview from the file using the IO registry entry for the custom layout
            // file type.
            return TorvolioFile.CreatePreviewInfo(file, IOManager.IORegistry[AECManager.CustomLayoutFileTypeID]);
        }

        #endregion	// IPreviewInfoCreator Members

        #region - ITorvolioLoader Members -

        public virtual FileTypeDescriptionList SupportedFileTypes
        {
            get {
                return m_fileTypeDescriptions;
            }
        }

        /// <summary>
        /// File type specific file header
        /// </summary>
        public FourCC Signature
        {
            // Uses the writer's signature constant; the versions 0 and 1 below match the header
            // values the writer sets.
            get {
                return LayoutWriter.CYG_CHUNK_ID_LAYOUT_FILEHEAD;
            }
        }

        /// <summary>
        /// File type high version
        /// </summary>
        public int VersionHigh
        {
            get {
                return 0;
            }
        }

        /// <summary>
        /// File type low version
        /// </summary>
        public int VersionLow
        {
            get {
                return 1;
            }
        }

        #endregion	// ITorvolioLoader Members

        #region - ILayoutLoader Members -

        /// <summary>
        /// Load a layout outline file.
        /// </summary>
        /// <returns>
        /// BaseLayoutProperties object.
        /// </returns>
        public virtual BaseLayoutProperties Load(string fileName)
        {
            // Returns null for a missing file or on any exception, including the exceptions thrown
            // inside the try block, which are caught and logged below.
            BaseLayoutProperties loadedLayoutProps = null;
            Stream fileStream = null;
            // Taken before the context is changed so finally can put back whatever was active
            // before.
            SerializationContextBackup backup = SerializationContext.BackupContext();

            try {
                if(!File.Exists(fileName)) {
                    return null;
                }

                fileStream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);

                // Drops materials and strings left from an earlier load.
                m_postProcData.Clear();

                using(TorvolioFile layoutFile = new TorvolioFile()) {
                    // A failed read becomes an exception that ends in the catch below and a null
                    // result.
                    if(!layoutFile.Read(fileStream)) {
                        throw new BaseException("Reading the layout file stream failed.");
                    }

                    // The loader and file version are only set when the formatter's context is a
                    // SerializationContext.
                    if(Util.DefaultFormatter.Context.Context is SerializationContext serializationContext) {
                        serializationContext.CurrentLoader = this;
                        serializationContext.CurrentWriter = null;
                        serializationContext.FileVersionHigh = layoutFile.Header.VersionHigh;
                        serializationContext.FileVersionLow = layoutFile.Header.VersionLow;
                    }

                    // Chunk IDs not handled below are ignored. If several base-properties chunks
                    // occur, the last one read wins.
                    foreach(FileChunk layoutChunk in layoutFile.Chunks) {
                        if(layoutChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_BASEPROPS) {
                            loadedLayoutProps = ReadBasePropertiesChunk(layoutChunk) as BaseLayoutProperties;
                            if(loadedLayoutProps == null) {
                                // A chunk that does not deserialize into BaseLayoutProperties
                                // aborts the whole load.
                                throw new BaseNullReferenceException("Reading a base properties chunk failed.");
                            }
                        }
                        else if(layoutChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_MATERIAL) {
                            MaterialCreationData matCreationData = new MaterialCreationData();

                            // The decoded material and its GUIDs are only queued here; they are
                            // resolved during post processing.
                            matCreationData.Material = CygFile.DecodeMaterialChunk(layoutChunk, out matCreationData.MaterialGuid, out matCreationData.TextureGuid, out matCreationData.NormalGuid, out matCreationData.NameGuid, true, out matCreationData.AlreadyLoaded);

                            m_postProcData.Materials.Add(matCreationData);
                        }
                        else if(layoutChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_TEXTURE) {
                            ITexture texture = CygFile.DecodeTextureChunk(layoutChunk);

                            if(texture != null) {
                                // Decoded textures are registered with the scene manager instead
                                // of being kept by the loader.
                                SceneManager.AddTexture(texture);
                            }
                        }
                        else if(layoutChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_STRINGS) {
                            DictionaryEntryList stringList = TorvolioFile.DecodeStringChunk(layoutChunk);

                            // The first string chunk becomes the table; later ones, one per locale
                            // as the writer splits them, are appended.
                            if(m_postProcData.StringTable == null) {
                                m_postProcData.StringTable = stringList;
                            }
                            else {
                                m_postProcData.StringTable.AddRange(stringList);
                            }
                        }
                    }
                }

                fileStream.Close();

                // Runs once all chunks are read, so queued materials can use strings and textures
                // from any chunk position.
                m_postProcData.DoPostProcessing(null);

                if(loadedLayoutProps != null) {
                    // Each material of the loaded layout rebuilds its references only after post
                    // processing; every entry is cast to AECMaterial.
                    foreach(CaltaRa.Materials.IAECMaterial mat in loadedLayoutProps.Materials) {
                        ((CaltaRa.Materials.AECMaterial)mat).OnReconstructReferences();
                    }
                }

                return loadedLayoutProps;
            }
            catch(Exception e) {
                Logging.Log(this, "Load", e.ToString(), LoggingType.Error);

                if(fileStream != null) {
                    fileStream.Close();
                }

                return null;
            }
            finally {
                // Restores the serialization context on success and failure alike.
                if(backup != null) {
                    backup.Restore();
                }
            }
        }

        /// <summary>
        /// Read base properties chunk.
        /// </summary>
        /// <returns>
        /// Read line base properties or null.
        /// </returns>
        BaseProperties ReadBasePropertiesChunk(FileChunk chunk)
        {
            // Reads an int32 byte count, then that many bytes, and deserializes them with the
            // default formatter, mirroring CreateBasePropertiesChunk. Any failure is logged and
            // gives null.
            try {
                BinaryReader chunkReader = chunk.OpenRead();

                int dataLength = chunkReader.ReadInt32();

                MemoryStream dataStream = new MemoryStream(chunkReader.ReadBytes(dataLength));

                // Cast to BaseProperties only; the caller narrows it to BaseLayoutProperties.
                BaseProperties baseProps = (BaseProperties)Util.DefaultFormatter.Deserialize(dataStream);

                dataStream.Close();
                chunk.Close();

                return baseProps;
            }
            catch(SerializationException e) {
                Logging.Log(this, "ReadBasePropertiesChunk", e.ToString(), LoggingType.Error);

                return null;
            }
            catch(Exception e) {
                Logging.Log(this, "ReadBasePropertiesChunk", e.ToString(), LoggingType.Error);

                return null;
            }
            finally {
                // Closes the chunk on every path, including the failure paths.
                chunk.Close();
            }
        }

        #endregion	// ILayoutLoader Members
    }	// class LayoutLoader

    #endregion class LayoutLoader

    #region class LayoutWriter

    /// <summary>
    /// The writer for writing layout libraries
    /// </summary>
    public class LayoutWriter : Writer, ILayoutWriter
    {
        #region - Constants -

        /// <summary>
        /// Default preview size written into the writer options.
        /// </summary>
        const int PREVIEW_IMAGE_WIDTH = 64;
        const int PREVIEW_IMAGE_HEIGHT = 64;

        /// <summary>
        /// Header signature shared with LayoutLoader.Signature.
        /// </summary>
        public static FourCC CYG_CHUNK_ID_LAYOUT_FILEHEAD = new FourCC("LAYO");

        #endregion	// Constants

        #region - Constructors -

        public LayoutWriter() : base(1)
        {
            SupportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strLayoutFileDescription"), ".layout"));
            // Registers the "WithPreview", "PreviewWidth" and "PreviewHeight" options that Write
            // reads.
            WriterOptions.AddDefaultPreviewProperties(true, PREVIEW_IMAGE_WIDTH, PREVIEW_IMAGE_HEIGHT);
        }

        #endregion	// Constructors

        #region - IPlugIn Members -

        public override string Name
        {
            get {
                return "Torvolio Layout Writer";
            }
        }

        #endregion	// IPlugIn Members

        #region - ITorvolioWriter Members -

        /// <summary>
        /// File type specific file header
        /// </summary>
        public FourCC Signature
        {
            get {
                return CYG_CHUNK_ID_LAYOUT_FILEHEAD;
            }
        }

        /// <summary>
        /// File type high version
        /// </summary>
        public int VersionHigh
        {
            get {
                return 0;
            }
        }

        /// <summary>
        /// File type low version
        /// </summary>
        public int VersionLow
        {
            get {
                return 1;
            }
        }

        #endregion	// ITorvolioWriter Members

        #region - ILayoutWriter Members -

        /// <summary>
        /// Write a layout item.
        /// </summary>
        /// <returns>
        /// True if write succeeded, false if failed.
        /// </returns>
        public virtual bool Write(BaseLayoutProperties layoutProps, string fileName)
        {
            // A null layout is an argument error, whereas an empty file name only returns false.
            if(layoutProps == null) {
                throw new BaseArgumentNullException("layoutProps");
            }

            if(string.IsNullOrEmpty(fileName)) {
                return false;
            }

            // The file name used is the one returned by ValidateFileExtension, not the one passed
            // in.
            string validFileName = ValidateFileExtension(fileName);
            SerializationContextBackup backup = SerializationContext.BackupContext();
            Stream fileStream = null;

            try {
                // FileMode.Create replaces an existing file of that name.
                fileStream = new FileStream(validFileName, FileMode.Create);

                using(TorvolioFile layoutFile = new TorvolioFile()) {
                    layoutFile.Header.Signature = CYG_CHUNK_ID_LAYOUT_FILEHEAD;
                    layoutFile.Header.VersionHigh = 0;
                    layoutFile.Header.VersionLow = 1;

                    // Marks this writer as current and publishes the file version while the
                    // properties are serialized.
                    if(Util.DefaultFormatter.Context.Context is SerializationContext serializationContext) {
                        serializationContext.CurrentLoader = null;
                        serializationContext.CurrentWriter = this;
                        serializationContext.FileVersionHigh = layoutFile.Header.VersionHigh;
                        serializationContext.FileVersionLow = layoutFile.Header.VersionLow;
                    }

                    MaterialList writtenMaterials = new MaterialList();
                    TextureList writtenTextures = new TextureList();
                    DictionaryEntryList stringTable = new DictionaryEntryList();
                    FileChunk layoutChunk;

                    // The properties chunk is the first chunk; if it cannot be created nothing is
                    // written and false is returned.
                    layoutChunk = CreateBasePropertiesChunk(layoutProps);

                    if(layoutChunk == null) {
                        fileStream.Close();

                        return false;
                    }

                    layoutFile.Chunks.Add(layoutChunk);

                    // Each layout material adds the materials, textures and strings it uses to the
                    // three collection lists; every entry is cast to AECMaterial.
                    foreach(var material in layoutProps.Materials) {
                        ((CaltaRa.Materials.AECMaterial)material).CollectItems(writtenMaterials, writtenTextures, stringTable);
                    }

                    for(int i = 0; i < writtenMaterials.Count; i++) {
                        // Chunks that come back null are skipped without failing the write.
                        layoutChunk = CygFile.CreateMaterialChunk(writtenMaterials[i]);

                        if(layoutChunk != null) {
                            layoutFile.Chunks.Add(layoutChunk);
                        }
                    }

                    for(int i = 0; i < writtenTextures.Count; i++) {
                        // Textures are written with FileEmbeddingType.Reference rather than
                        // embedded.
                        layoutChunk = CygFile.CreateTextureChunk(writtenTextures[i], FileEmbeddingType.Reference);

                        if(layoutChunk != null) {
                            layoutFile.Chunks.Add(layoutChunk);
                        }
                    }

                    // One string chunk per locale; each chunk takes its LCID from the first entry
                    // of its list.
                    DictionaryEntryList[] splitStringLists = Dictionary.SplitListByLocale(stringTable);

                    if(splitStringLists != null) {
                        for(int i = 0; i < splitStringLists.Length; i++) {
                            DictionaryEntryList stringList = splitStringLists[i];

                            layoutChunk = TorvolioFile.CreateStringChunk(stringList[0].EntryCultureLCID, stringList);

                            if(layoutChunk != null) {
                                layoutFile.Chunks.Add(layoutChunk);
                            }
                        }
                    }

                    // Preview failures are logged and swallowed, so the file is still written
                    // without a preview.
                    if((bool)WriterOptions["WithPreview"]) {
                        try {
                            // Rendered at the configured preview size; a result that is not a
                            // Bitmap becomes null.
                            System.Drawing.Bitmap previewImage = layoutProps.CreatePreviewImage((int)WriterOptions["PreviewWidth"], (int)WriterOptions["PreviewHeight"], false, 512, 512) as System.Drawing.Bitmap;

                            layoutChunk = TorvolioFile.CreatePreviewChunk(previewImage, string.Empty);

                            if(layoutChunk != null) {
                                layoutFile.Chunks.Add(layoutChunk);
                            }

                            if(previewImage != null) {
                                previewImage.Dispose();
                            }
                        }
                        catch(Exception e) {
                            Logging.Log(this, "Write", e.ToString(), LoggingType.Error);
                        }
                    }

                    // All chunks are written to the stream in one call at the end.
                    layoutFile.Write(fileStream);
                }

                fileStream.Close();

                return true;
            }
            catch(Exception e) {
                // Any failure logs, closes the stream and returns false.
                Logging.Log(this, "Write", e.ToString(), LoggingType.Error);

                if(fileStream != null) {
                    fileStream.Close();
                }

                return false;
            }
            finally {
                if(backup != null) {
                    backup.Restore();
                }
            }
        }

        /// <summary>
        /// Create a base properties chunk.
        /// </summary>
        /// <returns>
        /// The created chunk or null if failed.
        /// </returns>
        FileChunk CreateBasePropertiesChunk(BaseProperties baseProps)
        {
            // Serializes into a memory stream first so the length is known, then writes an int32
            // length followed by that many bytes, the layout ReadBasePropertiesChunk expects. For
            // example, 1200 serialized bytes give a chunk of 4 + 1200 bytes. Returns null on
            // failure.
            FileChunk fileChunk = null;

            try {
                fileChunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_BASEPROPS);

                BinaryWriter chunkWriter = fileChunk.OpenWrite();

                MemoryStream dataStream = new MemoryStream();

                Util.DefaultFormatter.Serialize(dataStream, baseProps);

                chunkWriter.Write((int)dataStream.Length);

                // GetBuffer can be longer than the data, so the count is limited to the stream's
                // Length.
                chunkWriter.Write(dataStream.GetBuffer(), 0, (int)dataStream.Length);

                dataStream.Close();
                fileChunk.Close();

                return fileChunk;
            }
            catch(Exception e) {
                Logging.Log(this, "CreateBasePropertiesChunk", e.ToString(), LoggingType.Error);

                // A partly written chunk is closed and disposed before null is returned.
                if(fileChunk != null) {
                    fileChunk.Close();
                    fileChunk.Dispose();
                }

                fileChunk = null;

                return null;
            }
        }

        #endregion	// ILayoutWriter Members
    }	// class LayoutWriter

    #endregion class LayoutWriter
}	// namespace Torvolio.CyAEC.Elements.Layer
