/*
 * Writes a fence segment to a Torvolio chunk file that FenceLoader reads back. Write attaches
 * copies of the properties' materials and texture transforms to the segment and marks the shared
 * serialization context with this writer and version 0.2. It then adds chunks in this order: the
 * serialized segment, one per visual material, one string chunk per locale group, one per texture,
 * and an optional preview. The context is backed up before writing and restored afterward.
 * SaveNode is separate and decides from MeshEmbeddingType whether a mesh node must be written into
 * memory.
 */
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Serialization;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Globalization;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo.Collections;
using System.Drawing;
using System;
using System.IO;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Elements.Railing;

namespace Torvolio.CaltaRa.Elements.Fence
{
    public class FenceWriter : Writer
    {
        /// <summary>
        /// Registers ".cyz" plus the writer options that Write later reads by key: "WithPreview",
        /// "PreviewWidth", "PreviewHeight" and "Name".
        /// </summary>
        public FenceWriter() : base(1)
        {
            base.SupportedFileTypes.Add(new FileTypeDescription(Strings.strRailingFileDescription, ".cyz"));
            base.WriterOptions.AddDefaultPreviewProperties(true, 0x40, 0x40);
            base.WriterOptions.AddPreviewNameProperty("");
        }

        #region IVisuWriter Member

        public override string Name
        {
            get { return "Torvolio Railing Writer"; }
        }

        #endregion

        #region ITorvolioWriter Member

        public FourCC Signature
        {
            // Shared with FenceLoader.Signature; together with VersionHigh and VersionLow, which
            // give 0.2, it goes into the file header.
            get { return CYG_CHUNK_ID_FENCEGSEGMENT_FILEHEAD; } 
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

        #region Write methods

        /// <summary>
        /// Read only by SaveNode; Write links textures whatever this is set to.
        /// </summary>
        public FileEmbeddingType MeshEmbeddingType
        {
            get;
            set;
        }


        /// <summary>
        /// Throws on a null segment and returns false for an empty file name. Otherwise it returns
        /// true only when the whole file was written, and it logs and returns false on any
        /// exception. props and visuMats are dereferenced without checks. fenceSeg is modified: its
        /// Materials, TexList and PostProcessData are replaced.
        /// </summary>
        public virtual bool Write(FenceSegment fenceSeg, Image preview, string fileName, bool saveNodes, BaseFenceProperties props, MaterialList visuMats)
        {

            if (fenceSeg == null)
            {
                throw new BaseArgumentNullException("fenceSeg");
            }

            if (string.IsNullOrEmpty(fileName))
            {
                return false;
            }


            // The copies are put on the segment so they are serialized inside the segment chunk;
            // FenceLoader.Load later moves them back out.
            fenceSeg.Materials = new AECMaterialList(props.Materials);
            fenceSeg.TexList = new Transform3DList(props.TextureTransformList);

            fenceSeg.PostProcessData = new PostProcessData();
            string file = base.ValidateFileExtension(fileName);
            FileChunk previewChunk = null;
            IViewMap viewMap = Application.ActiveViewMap;
            // Preview errors are logged and swallowed, so a failed view capture never stops the
            // save; the preview chunk is simply left out.
            if (((bool)base.WriterOptions["WithPreview"]) && (viewMap != null))
            {
                try
                {
                    Bitmap viewImage = viewMap.GetImage((int)base.WriterOptions["PreviewWidth"], (int)base.WriterOptions["PreviewHeight"]) as Bitmap;
                    if (viewImage != null)
                    {
                        try
                        {
                            previewChunk = TorvolioFile.CreatePreviewChunk((Bitmap)preview, (string)base.WriterOptions["Name"], file);
                        }
                        finally
                        {
                            viewImage.Dispose();
                        }
                    }
                }
                catch (Exception previewException)
                {
                    Logging.Log(this, "Write", previewException.ToString(), LoggingType.Error);
                }
            }

            SerializationContextBackup caboutBackup = SerializationContext.BackupContext();
            Stream stream = null;
            try
            {
                stream = new FileStream(file, FileMode.Create);
                using (TorvolioFile cygTORVOLIOFile = new TorvolioFile())
                {
                    cygTORVOLIOFile.Header.Signature = CYG_CHUNK_ID_FENCEGSEGMENT_FILEHEAD;
                    cygTORVOLIOFile.Header.VersionHigh = VersionHigh;
                    cygTORVOLIOFile.Header.VersionLow = VersionLow;
                    // Mirrors the loader: CurrentWriter is set and CurrentLoader cleared, so
                    // CheckFileVersion returns false while serializing, and the version fields are
                    // available.
                    SerializationContext context = Util.DefaultFormatter.Context.Context as SerializationContext;
                    if (context != null)
                    {
                        context.CurrentLoader = null;
                        context.CurrentWriter = this;
                        context.FileVersionHigh = cygTORVOLIOFile.Header.VersionHigh;
                        context.FileVersionLow = cygTORVOLIOFile.Header.VersionLow;
                    }
                    FileChunk railingChunk = CreateRailingChunk(fenceSeg);
                    // If serializing the segment fails, CreateRailingChunk returns null and the
                    // file is written without a segment chunk.
                    if (railingChunk != null)
                    {
                        cygTORVOLIOFile.Chunks.Add(railingChunk);
                    }


                    DictionaryEntryList entries = new DictionaryEntryList();
                    TextureList textures = new TextureList();
                    // Each material yields a material chunk. Its base texture is queued for a
                    // texture chunk, and its dictionary entries are gathered for the string
                    // chunks.
                    foreach (IMaterial material in visuMats)
                    {
                        FileChunk chunk2;
                        if (material.BaseTexture != null)
                        {
                            textures.Add(material.BaseTexture);
                        }
                        chunk2 = CygFile.CreateMaterialChunk(material);
                        cygTORVOLIOFile.Chunks.Add(chunk2);
                        entries.AddRange(Dictionary.GetEntries(material.GUID));
                    }
                    // Entries are split by locale, and the first entry of each group supplies the
                    // LCID for that group's chunk.
                    DictionaryEntryList[] listArray = Dictionary.SplitListByLocale(entries);
                    if (listArray != null)
                    {
                        for (int i = 0; i < listArray.Length; i++)
                        {
                            DictionaryEntryList list2 = listArray[i];
                            FileChunk chunk3 = TorvolioFile.CreateStringChunk(list2[0].EntryCultureLCID, list2);
                            if (chunk3 != null)
                            {
                                cygTORVOLIOFile.Chunks.Add(chunk3);
                            }
                        }
                    }
                    foreach (ITexture texture in textures)
                    {
                        FileEmbeddingType embeddingType = 0;
                        // Textures are always written as links to their files, never embedded.
                        embeddingType = FileEmbeddingType.LinkFile;
                        FileChunk chunk4 = CygFile.CreateTextureChunk(texture, embeddingType);
                        if (chunk4 != null)
                        {
                            cygTORVOLIOFile.Chunks.Add(chunk4);
                        }
                    }
                    if (previewChunk != null)
                    {
                        cygTORVOLIOFile.Chunks.Add(previewChunk);
                    }
                    cygTORVOLIOFile.Write(stream);
                }
                stream.Close();
                return true;
            }
            catch (Exception exception)
            {
                Logging.Log(this, exception);
                return false;
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
                if (caboutBackup != null)
                {
                    caboutBackup.Restore();
                }
            }
        }

        /// <summary>
        /// Writes an Int32 byte count and then the serialized bytes. GetBuffer returns the whole
        /// internal buffer, which can be longer than the data, so only Length bytes are written. On
        /// failure it closes and disposes the partial chunk, logs the error and returns null.
        /// </summary>
        FileChunk CreateRailingChunk(FenceSegment seg)
        {
            FileChunk chunk = null;
            try
            {
                chunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_RAILING_SEGMENT);
                BinaryWriter writer = chunk.OpenWrite();
                MemoryStream serializationStream = new MemoryStream();
                Util.DefaultFormatter.Serialize(serializationStream, seg);
                writer.Write((int)serializationStream.Length);
                writer.Write(serializationStream.GetBuffer(), 0, (int)serializationStream.Length);
                serializationStream.Close();
                chunk.Close();
                return chunk;
            }
            catch (Exception exception)
            {
                Logging.Log(this, "CreateFenceChunk", exception.ToString(), LoggingType.Error);
                if (chunk != null)
                {
                    chunk.Close();
                    chunk.Dispose();
                }
                return null;
            }
        }



        /// <summary>
        /// Returns a stream holding the node's mesh only when the mesh must be embedded. With
        /// LinkFile that happens when objectFile is empty, does not exist, or its existence check
        /// throws; with EmbedFile it always happens; any other setting returns null. It also
        /// returns null when no ".cyg" mesh writer is registered or the write fails. For example,
        /// LinkFile with an existing object file returns null.
        /// </summary>
        public static MemoryStream SaveNode(string objectFile, ISceneNode node, FenceWriter writer)
        {
            bool writeToMem = false;

            // decide wether to embed mesh in file
            if (writer.MeshEmbeddingType == FileEmbeddingType.LinkFile)
            {
                try
                {
                    writeToMem = string.IsNullOrEmpty(objectFile) || !File.Exists(objectFile);
                }
                catch
                {
                    writeToMem = true;
                }
            }
            else if (writer.MeshEmbeddingType == FileEmbeddingType.EmbedFile)
            {
                writeToMem = true;
            }


            // save object to memory
            if (writeToMem)
            {
                ISceneNodeWriter cygNodeWriter = IOManager.IORegistry[CyFileType.Mesh].FindWriterByExtension("x.cyg") as ISceneNodeWriter;
                if (cygNodeWriter != null)
                {
                    MemoryStream stream = new MemoryStream();
                    if (cygNodeWriter.Write(node, stream, null))
                    {
                        return stream;
                    }
                }
            }

            return null;
        }

        #endregion


        #region Members
        /// <summary>
        /// Header signature "FSEG", shared by this writer and FenceLoader.
        /// </summary>
        public static FourCC CYG_CHUNK_ID_FENCEGSEGMENT_FILEHEAD = new FourCC("FSEG");

        const int PreviewWidth = 64;
        const int PreviewHeight = 64;
        # endregion
    }
}
