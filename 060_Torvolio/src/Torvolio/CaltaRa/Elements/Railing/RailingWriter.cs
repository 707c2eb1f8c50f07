/*
 * Saves a railing segment to a chunked file. Write first fills the segment's materials, texture
 * transforms and post-process data from the given properties. It then stamps a header with the
 * RSEG signature and version 0.2 and appends chunks in a fixed order: the serialized segment, one
 * chunk per material, one string chunk per locale of the materials' dictionary entries, one per
 * base texture, and an optional preview. While writing, the shared serialization context points at
 * this writer and the file version, and it is restored afterwards. SaveNode separately decides
 * whether a scene node's mesh must be embedded and, if so, writes it into a memory stream.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Serialization;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Globalization;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements.Railing
{
    public class RailingWriter : Writer
    {
        public static FourCC CYG_CHUNK_ID_RAILINGSEGMENT_FILEHEAD = new FourCC("RSEG");

        public FileEmbeddingType MeshEmbeddingType { get; set; }

        private const int previewWidth = 64;
        private const int previewHeight = 64;

        public RailingWriter()
            : base(1)
        {
            SupportedFileTypes.Add(new FileTypeDescription(Strings.strRailingFileDescription, ".cyr"));
            // Write later reads the options WithPreview, PreviewWidth, PreviewHeight and Name back
            // by key and casts them, so they must be registered before Write runs.
            WriterOptions.AddDefaultPreviewProperties(true, previewWidth, previewHeight);
            WriterOptions.AddPreviewNameProperty(string.Empty);
        }

        #region IPlugIn methods

        public override string Name
        {
            get { return "Torvolio Railing Writer"; }
        }

        public FourCC Signature
        {
            get { return CYG_CHUNK_ID_RAILINGSEGMENT_FILEHEAD; }
        }

        public int VersionHigh
        {
            get { return 0; }
        }

        public int VersionLow
        {
            get { return 2; }
        }

        #endregion

        #region IWriter methods

        /// <summary>
        /// Only a null railing throws. An empty file name, a failed segment serialization or any
        /// exception while writing returns false instead. The segment's Materials, TexList and
        /// PostProcessData are replaced before the file is opened, so those changes remain even
        /// when writing fails.
        /// </summary>
        public virtual bool Write(RailingSegment railing, Image preview, string fileName, bool saveNodes, BaseRailingProperties props, MaterialList visuMats)
        {
            if (railing == null)
                throw new BaseArgumentNullException("railing");

            if (string.IsNullOrEmpty(fileName))
                return false;
            railing.Materials = new AECMaterialList(props.Materials);
            railing.TexList = new Torvolio.CyMath.Collections.Transform3DList(props.TextureTransformList);
            railing.PostProcessData = new PostProcessData();
            var tmpFileName = ValidateFileExtension(fileName);
            FileChunk previewChunk = null;
            var viewMap = Torvolio.CyCore.Application.ActiveViewMap;

            // A preview is attempted only when the option is on and an active view exists; any
            // failure is logged and the file is still written without a preview chunk.
            if ((bool)WriterOptions["WithPreview"] && viewMap != null)
            {
                try
                {
                    var bitmap = viewMap.GetImage((int)WriterOptions["PreviewWidth"], (int)WriterOptions["PreviewHeight"]) as Bitmap;
                    if (bitmap != null)
                    {
                        previewChunk = TorvolioFile.CreatePreviewChunk((Bitmap)preview, (string)WriterOptions["Name"], tmpFileName);
                        bitmap.Dispose();
                    }
                }
                catch (Exception exc)
                {
                    Logging.Log(this, "Write", exc.ToString(), LoggingType.Error);
                }
            }
            Stream output = null;
            // The backup is taken before the shared formatter context is pointed at this writer
            // and file version below. The finally block restores it on every exit path, including
            // the early false return, so later serialization does not see this file's settings.
            var contextBackup = SerializationContext.BackupContext();
            try
            {
                output = new FileStream(tmpFileName, FileMode.Create);

                using (var destinationFile = new TorvolioFile())
                {
                    //set signature
                    destinationFile.Header.Signature = CYG_CHUNK_ID_RAILINGSEGMENT_FILEHEAD;
                    destinationFile.Header.VersionHigh = VersionHigh;
                    destinationFile.Header.VersionLow = VersionLow;

                    //set context for correct serialization
                    var oldContext = Util.DefaultFormatter.Context;
                    // Writer and version are stored only when the context is a
                    // SerializationContext; otherwise serialization runs with the context
                    // unchanged.
                    var context = oldContext.Context as SerializationContext;
                    if (context != null)
                    {
                        context.CurrentLoader = null;
                        context.CurrentWriter = this;
                        context.FileVersionHigh = destinationFile.Header.VersionHigh;
                        context.FileVersionLow = destinationFile.Header.VersionLow;
                    }

                    // A null chunk means serializing the railing failed and was logged; the file
                    // content is not written and the method returns false.
                    var railingChunk = CreateRailingChunk(railing);
                    if (railingChunk == null)
                        return false;
                    destinationFile.Chunks.Add(railingChunk);

                    //serialize all materials and their dictionary entries
                    var dictionaryEntries = new DictionaryEntryList();
                    var texList = new TextureList();

                    // Base textures are gathered here so their chunks follow all material and
                    // string chunks. Dictionary entries keyed by each material's GUID are
                    // collected for the locale split below.
                    foreach (var material in visuMats)
                    {
                        if (material.BaseTexture != null)
                            texList.Add(material.BaseTexture);

                        // save _all_ materials even default named ones: file could be modified...
                        var materialChunk = CygFile.CreateMaterialChunk(material);
                        destinationFile.Chunks.Add(materialChunk);

                        dictionaryEntries.AddRange(Dictionary.GetEntries(material.GUID));
                    }

                    // Each group from the split becomes one string chunk tagged with the LCID of
                    // its first entry, so all entries in a group are taken to share that culture.
                    // A null result writes no string chunks.
                    var splittedList = Dictionary.SplitListByLocale(dictionaryEntries);

                    if (splittedList != null)
                    {
                        for (var i = 0; i < splittedList.Length; ++i)
                        {
                            var entryList = splittedList[i];
                            var textChunk = TorvolioFile.CreateStringChunk(entryList[0].EntryCultureLCID, entryList);
                            if (textChunk != null)
                                destinationFile.Chunks.Add(textChunk);
                        }
                    }

                    foreach (var tex in texList)
                    {
                        // Textures are always written with AllowExternalFile, independent of
                        // MeshEmbeddingType. A null texture chunk skips that texture without
                        // logging.
                        var mode = default(FileEmbeddingType);
                        mode = FileEmbeddingType.AllowExternalFile;

                        var textureChunk = CygFile.CreateTextureChunk(tex, mode);
                        if (textureChunk != null)
                            destinationFile.Chunks.Add(textureChunk);
                    }

                    if (previewChunk != null)
                        destinationFile.Chunks.Add(previewChunk);

                    ((ChunkedFile)destinationFile).Write(output);
                }

                // If an exception is thrown before this line the stream is closed in the finally
                // block, and the catch block logs and returns false.
                output.Close();

                return true;
            }
            catch (Exception exc)
            {
                Logging.Log(this, exc);
                return false;
            }
            finally
            {
                if (contextBackup != null)
                    contextBackup.Restore();
                if (output != null)
                    output.Close();
            }
        }

        /// <summary>
        /// Serializes the segment with the shared formatter into a memory buffer, then writes the
        /// byte count followed by exactly that many bytes. GetBuffer may return a larger backing
        /// array, so the length bounds the copy: 300 serialized bytes give the count 300 and then
        /// 300 bytes. On any failure it logs, closes and disposes the partial chunk, and returns
        /// null.
        /// </summary>
        private FileChunk CreateRailingChunk(RailingSegment railing)
        {
            FileChunk chunk = null;

            try
            {
                chunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_RAILING_SEGMENT);

                var chunkWriter = chunk.OpenWrite();

                var buffer = new MemoryStream();

                Util.DefaultFormatter.Serialize(buffer, railing);

                chunkWriter.Write((int)buffer.Length);

                chunkWriter.Write(buffer.GetBuffer(), 0, (int)buffer.Length);

                buffer.Close();
                chunk.Close();

                return chunk;
            }
            catch (Exception e)
            {
                Logging.Log(this, "CreateRailingChunk", e.ToString(), LoggingType.Error);
                if (chunk != null)
                {
                    chunk.Close();
                    chunk.Dispose();
                }

                return null;
            }
        }

        /// <summary>
        /// Returns a stream holding the node written as a mesh when it must be embedded, otherwise
        /// null. With AllowExternalFile it embeds only when objectFile is empty or missing, and a
        /// failing existence check counts as missing. ForceInternalFile always embeds, and any
        /// other type returns null. For example, AllowExternalFile with an existing objectFile
        /// gives null.
        /// </summary>
        public static MemoryStream SaveNode(string objectFile, ISceneNode node, RailingWriter writer)
        {
            var needsSaving = false;

            if (writer.MeshEmbeddingType == FileEmbeddingType.AllowExternalFile)
            {
                try
                {
                    needsSaving = string.IsNullOrEmpty(objectFile) || !File.Exists(objectFile);
                }
                catch
                {
                    needsSaving = true;
                }
            }
            else if (writer.MeshEmbeddingType == FileEmbeddingType.ForceInternalFile)
            {
                needsSaving = true;
            }

            if (needsSaving)
            {
                // Returns null as well when no registered mesh writer matches this extension, the
                // match is not an ISceneNodeWriter, or its Write reports false.
                var writer2 = IOManager.IORegistry[CyFileType.Mesh].FindWriterByExtension("x.cyg") as ISceneNodeWriter;
                if (writer2 != null)
                {
                    var ms = new MemoryStream();
                    if (writer2.Write(node, ms, null))
                        return ms;
                }
            }

            return null;
        }

        #endregion
    }
}
