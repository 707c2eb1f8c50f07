/*
 * Reads fence segment files. Load checks that the file parses as a Torvolio chunk file, then marks
 * the shared serialization context with this loader and the file's version. It then walks the
 * chunks: it deserializes the segment, registers textures, and collects materials and string
 * tables. After closing the file it moves the segment's embedded materials and texture transforms
 * into the out lists and runs post-processing. CheckFileVersion lets deserialization code test the
 * version stored in that context, which Load backs up first and restores afterward.
 * LoadPreviewObject combines Load with a copy of the registered fence properties to build a
 * preview node.
 */
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Serialization;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Globalization;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;

using System;
using System.IO;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Elements.Railing;
using System.Collections.Generic;

namespace Torvolio.CaltaRa.Elements.Fence
{
    public class FenceLoader : ITorvolioLoader, ILoaderPreviewProvider, ILoaderPreviewNodeProvider
    {
        /// <summary>
        /// Holds one entry, for ".cyz" fence files; it is built once in the constructor and
        /// returned by SupportedFileTypes.
        /// </summary>
        readonly FileTypeDescriptionList supportedFileTypes;

        public FenceLoader()
        {
            supportedFileTypes = new FileTypeDescriptionList(1);
            supportedFileTypes.Add(new FileTypeDescription(Strings.strFenceFileDescription, ".cyz"));
        }

        #region IVisuLoader Member

        public virtual string Name
        {
            get { return "Torvolio Railing Loader"; }
        }

        public virtual FileTypeDescriptionList SupportedFileTypes
        {
            get { return supportedFileTypes; }
        }

        #endregion


        #region ITorvolioLoader Member

        public FourCC Signature
        {
            // Same FourCC that FenceWriter stamps into the header, so its files are recognized
            // here.
            get { return FenceWriter.CYG_CHUNK_ID_FENCEGSEGMENT_FILEHEAD; }
        }

        public int VersionHigh
        {
            // Together with VersionLow this gives version 0.2, matching the version FenceWriter
            // writes.
            get { return 0; }
        }

        public int VersionLow
        {
            get { return 2; }
        }

        #endregion

        #region ILoaderPreviewProvider Member

        public PreviewInfo CreatePreviewInfo(string file)
        {
            return TorvolioFile.CreatePreviewInfo(file, IOManager.IORegistry[AECManager.CustomOpeningConstructionFileTypeID]);
        }

        #endregion

        /// <summary>
        /// Returns null when the file is missing or any step throws, and the exception is logged.
        /// materials stays null unless the segment carried materials; texList stays null unless it
        /// also carried texture transforms.
        /// </summary>
        public virtual FenceSegment Load(string fileName, out AECMaterialList materials, out Transform3DList texList)
        {
            FenceSegment railingSegment = null;
            Stream fileStream = null;
            materials = null;
            texList = null;
            PostProcessData data = new PostProcessData();
            // The backup is taken before the context is changed, so the finally block restores the
            // shared serialization context on every path.
            SerializationContextBackup caboutBackup = SerializationContext.BackupContext();
            try
            {
                if (!File.Exists(fileName))
                {
                    return null;
                }
                fileStream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
                using (TorvolioFile cygTORVOLIOFile = new TorvolioFile())
                {
                    if (!cygTORVOLIOFile.Read(fileStream))
                    {
                        throw new BaseException("Reading the fence segment file stream failed.");
                    }
                    // CurrentLoader and the file version are set before any chunk is deserialized,
                    // so code running during deserialization can call CheckFileVersion; clearing
                    // CurrentWriter keeps the context from looking like a write.
                    SerializationContext context = Util.DefaultFormatter.Context.Context as SerializationContext;
                    if (context != null)
                    {
                        context.CurrentLoader = this;
                        context.CurrentWriter = null;
                        context.FileVersionHigh = cygTORVOLIOFile.Header.VersionHigh;
                        context.FileVersionLow = cygTORVOLIOFile.Header.VersionLow;
                    }
                    foreach (FileChunk chunk in cygTORVOLIOFile.Chunks)
                    {
                        // Each segment chunk replaces railingSegment. A chunk that fails to
                        // deserialize aborts the whole load through the catch below.
                        if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_RAILING_SEGMENT)
                        {
                            railingSegment = ReadRailingChunk(chunk);
                            if (railingSegment == null)
                            {
                                throw new BaseNullReferenceException("Reading a construction chunk failed.");
                            }
                        }
                        else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_TEXTURE)
                        {
                            Guid textureGuid;
                            string textureName;
                            // A texture that decodes is registered with SceneManager; one that
                            // does not is skipped and loading goes on.
                            ITexture texture = CygFile.DecodeTextureChunk(chunk, out textureGuid, true, out textureName);
                            if (texture == null)
                            {
                                FileChunk fileChunk = (FileChunk)chunk.Clone();
                                new ImageFileNotFoundException("Texture file not found.", textureName).FileChunk = fileChunk;
                            }
                            else
                            {
                                SceneManager.AddTexture(texture);
                            }
                        }
                        else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_MATERIAL)
                        {
                            MaterialCreationData mcd = new MaterialCreationData();
                            mcd.Material = CygFile.DecodeMaterialChunk(chunk, out mcd.MaterialGuid, out mcd.TextureGuid, out mcd.NormalGuid, out mcd.NameGuid, true, out mcd.AlreadyLoaded);
                            // Materials are gathered into the post-process data instead of being
                            // applied here.
                            data.Materials.Add(mcd);
                        }
                        else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_STRINGS)
                        {
                            DictionaryEntryList stringTable = TorvolioFile.DecodeStringChunk(chunk);
                            // The first string table is kept as it is and later ones are appended
                            // to it, so several locale chunks merge into one list.
                            if (data.StringTable == null)
                            {
                                data.StringTable = stringTable;
                            }
                            else
                            {
                                data.StringTable.AddRange(stringTable);
                            }
                        }
                    }
                }
                fileStream.Close();
                // The segment serialized its own material list and texture transforms. Here they
                // are copied into the out parameters and each material rebuilds its references.
                // Only when transforms exist are the segment's copies cleared and post-processing
                // run.
                if ((railingSegment != null) && (railingSegment.Materials != null))
                {
                    materials = new AECMaterialList(railingSegment.Materials);
                    foreach (IAECMaterial material in materials)
                    {
                        AECMaterial material2 = (AECMaterial)material;
                        material2.OnReconstructReferences();
                    }
                    if (railingSegment.TexList != null)
                    {
                        texList = new Transform3DList(railingSegment.TexList);
                        railingSegment.Materials = null;
                        railingSegment.TexList = null;
                        data.DoPostProcessing(null);
                    }
                }
                return railingSegment;
            }
            catch (Exception exception)
            {
                Logging.Log(this, exception);
                if (fileStream != null)
                {
                    fileStream.Close();
                }
                return null;
            }
            finally
            {
                if (caboutBackup != null)
                {
                    caboutBackup.Restore();
                }
            }
        }

        /// <summary>
        /// Reads the layout CreateRailingChunk writes: an Int32 byte count followed by that many
        /// bytes of formatter output. Any failure is logged and returns null, and the chunk is
        /// closed in finally on every path.
        /// </summary>
        FenceSegment ReadRailingChunk(FileChunk data)
        {
            try
            {
                BinaryReader reader = data.OpenRead();
                int num = reader.ReadInt32();
                MemoryStream serializationStream = new MemoryStream(reader.ReadBytes(num));
                FenceSegment segment = (FenceSegment)Util.DefaultFormatter.Deserialize(serializationStream);
                serializationStream.Close();
                data.Close();
                return segment;
            }
            catch (SerializationException exception)
            {
                Logging.Log(this, "ReadRailingChunk", exception.ToString(), LoggingType.Error);
                return null;
            }
            catch (Exception exception2)
            {
                Logging.Log(this, "ReadRailingChunk", exception2.ToString(), LoggingType.Error);
                return null;
            }
            finally
            {
                data.Close();
            }
        }


        /// <summary>
        /// Returns true only while a FenceLoader is the current loader and the file version reaches
        /// the minimum. A 0.2 file against minimum 0.1 passes, since the high parts are equal and
        /// low 2 ≥ 1. A 1.0 file against 0.2 passes through the larger high part. A 0.1 file
        /// against 0.2 fails. During a write, or with some other context, it returns false.
        /// </summary>
        public static bool CheckFileVersion(StreamingContext context, int minVersionHigh, int minVersionLow)
        {
            SerializationContext ctx = context.Context as SerializationContext;
            return ctx != null && ctx.CurrentLoader is FenceLoader &&
                   ((ctx.FileVersionLow >= minVersionLow && ctx.FileVersionHigh >= minVersionHigh) 
                   || ctx.FileVersionHigh > minVersionHigh);
        }

        public static SceneNode LoadNode(byte[] objectData)
        {
            // The loader is found by extension, so a placeholder file name ending in ".cyg" is
            // enough for the lookup. Returns null when no scene node loader is registered for it.
            ISceneNodeLoader loader = IOManager.IORegistry[CyFileType.Sweep].FindLoaderByExtension("x.cyg") as ISceneNodeLoader;
            SceneNode node = null;
            if (loader != null)
            {
                MemoryStream stream = new MemoryStream(objectData);
                node = loader.Load(stream) as SceneNode;
            }

            return node;
        }

        public ISceneNode LoadPreviewObject(string file)
        {
            // Works on a copy of the registered fence properties for subtype 0, so the preview
            // reflects current settings without changing them; if none are registered, fresh
            // defaults with default materials are used.
            Torvolio.CyCore.Collections.BasePropertiesCollList taggedObject = Application.BaseProps.FindBasePropertiesList(typeof(BaseFence), 0);

            BaseFenceProperties prop = null;
            if (taggedObject != null)
            {
                prop = taggedObject.GetTypedObject(typeof(BaseFenceProperties)) as BaseFenceProperties;
            }
            if (prop == null)
            {
                prop = new BaseFenceProperties(typeof(BaseFence), true);
            }
            else
            {
                prop = new BaseFenceProperties(prop);
            }
            AECMaterialList materials;
            Transform3DList texTransformList;
            RailingSegment seg = Load(file, out materials, out texTransformList);

            MaterialList visuMats = new MaterialList();

            // The file's materials, transforms and segment overwrite those of the copy. Visual
            // materials are then instantiated into visuMats, which the preview construction uses.
            prop.Materials.CopyValuesFrom(materials);
            prop.TextureTransformList.CopyValuesFrom(texTransformList);
            prop.DefaultSegment.CopyValuesFrom(seg);

            prop.Materials.InstantiateVisuMaterials(false);
            prop.Materials.UpdateVisuMaterials(visuMats);

            return BaseRailing.ConstructPreviewSegment(prop, visuMats, prop.TextureTransformList, false);

        }
    }

}
