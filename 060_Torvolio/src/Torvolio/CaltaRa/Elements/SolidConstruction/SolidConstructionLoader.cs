using System;
using System.Collections.Generic;
using System.IO;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Serialization;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Globalization;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements.SolidConstruction
{
    /// <summary>
    /// Defines the loader for a <see cref="Torvolio.CyAEC.Elements.SolidConstruction.SolidConstructionProperties"/>.
    /// </summary>
    class SolidConstructionLoader
      : ISolidConstructionLoader
    {
        /// <summary>
        /// Holds the supported file type descriptions.
        /// </summary>
        private readonly FileTypeDescriptionList descriptions;

        /// <summary>
        /// Holds the post processing data.
        /// </summary>
        private readonly PostProcessData mPost = new PostProcessData();

        /// <summary>
        /// Creates a new instance of this class.
        /// </summary>
        public SolidConstructionLoader()
        {
            descriptions = new FileTypeDescriptionList(1);
            descriptions.Add(new FileTypeDescription(
                ResourceHelper.GetString("strSolidFileDescription"),
                ".solid"
                ));
        }
        #region ILoader interface

        /// <summary>
        /// Gets the name of this loader.
        /// </summary>
        public virtual string Name
        {
            get { return "Torvolio Solid Construction Loader"; }
        }

        /// <summary>
        /// Gets a list of resource file type descriptions supported by the loader.
        /// </summary>
        public virtual FileTypeDescriptionList SupportedFileTypes
        {
            get { return descriptions; }
        }

        #endregion /// ILoader interface

        #region ITorvolioLoader interface

        /// <summary>
        /// Gets the signature (fourcc code) for the TorvolioFile.
        /// </summary>
        public FourCC Signature
        {
            get { return SolidConstructionWriter.CYG_CHUNK_ID_SOLIDCONSTRUCTION_FILEHEAD; }
        }

        /// <summary>
        /// Gets the high version of the TorvolioFile.
        /// </summary>
        public int VersionHigh
        {
            get { return 0; }
        }

        /// <summary>
        /// Gets the low version of the TorvolioFile.
        /// </summary>
        public int VersionLow
        {
            get { return 1; }

            /// Version history:
            ///  * 0.1  - Initial version
        }

        /// <summary>
        /// Creates a <see cref="Torvolio.CyUtil.IO.PreviewInfo"/> object from the
        /// file located at the given position.
        /// </summary>
        /// <param name="file">Provides the (absolute) path to a valid file.</param>
        /// <returns>The created <see cref="Torvolio.CyUtil.IO.PreviewInfo"/> object.</returns>
        public PreviewInfo CreatePreviewInfo(string file)
        {
            return TorvolioFile.CreatePreviewInfo(
                file, IOManager.IORegistry[AECManager.CustomSolidConstructionFileTypeID]);
        }

        #endregion /// ITorvolioLoader interface

        /// <summary>
        /// Loads a solid construction file and returns its properties.
        /// </summary>
        /// <param name="fileName">Name of the file that should be loaded.</param>
        /// <returns>The loaded properties, or null if loading failed.</returns>
        public virtual SolidConstructionProperties Load(string fileName)
        {
            SolidConstructionProperties result = null;
            Stream fs = null;
            // The shared serialization context is saved first and restored in finally, since this
            // method replaces its loader and file version for the read.
            SerializationContextBackup backup = SerializationContext.BackupContext();

            try
            {
                if (!File.Exists(fileName))
                    return null;

                // Open the file at the given path.
                fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
                // Post processing data is cleared per load because the loader instance is reused.
                mPost.Clear();

                // Read the contents from the stream and close it afterwards.
                using (var file = new TorvolioFile())
                {
                    if (!file.Read(fs))
                        throw new BaseException("Reading the solid construction file stream failed.");

                    // First register the loader with a serialization context.
                    var context = Util.DefaultFormatter.Context.Context as SerializationContext;
                    if (context != null)
                    {
                        context.CurrentLoader = this;
                        context.CurrentWriter = null;
                        // The file's version is published so that deserializing code can read
                        // older layouts.
                        context.FileVersionHigh = file.Header.VersionHigh;
                        context.FileVersionLow = file.Header.VersionLow;
                    }

                    // Iterate through the chunks.
                    foreach (FileChunk chunk in file.Chunks)
                    {
                        if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_BASEPROPS)
                        {
                            // A file with several property chunks keeps the last one; a chunk of
                            // another properties type throws an invalid cast and the load returns
                            // null.
                            result = (SolidConstructionProperties)BaseProperties.ReadBasePropertiesChunk(chunk);
                            if (result == null)
                                throw new BaseNullReferenceException("Reading a base properties chunk failed.");
                        }
                        else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_MATERIAL)
                        {
                            var creationData = new MaterialCreationData();
                            creationData.Material = CygFile.DecodeMaterialChunk(chunk,
                                out creationData.MaterialGuid,
                                out creationData.TextureGuid,
                                out creationData.NormalGuid,
                                out creationData.NameGuid,
                                true,
                                out creationData.AlreadyLoaded);
                            mPost.Materials.Add(creationData);
                        }
                        else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_TEXTURE)
                        {
                            ITexture texture = CygFile.DecodeTextureChunk(chunk);
                            if (texture != null)
                            {
                                SceneManager.AddTexture(texture);
                            }
                        }
                        else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_STRINGS)
                        {
                            // Several string chunks are merged into one table in file order.
                            DictionaryEntryList strings = TorvolioFile.DecodeStringChunk(chunk);
                            if (mPost.StringTable == null)
                            {
                                mPost.StringTable = strings;
                            }
                            else
                            {
                                mPost.StringTable.AddRange(strings);
                            }
                        }
                    }
                }
                // The stream is closed before post processing, which needs only the collected
                // data.
                fs.Close();

                // Do some post loading processing.
                mPost.DoPostProcessing(null);

                // Must be called, so the material can do its post processing
                // like registering the material to others.
                if (result != null)
                {
                    // Materials are processed after DoPostProcessing so that the textures and
                    // strings they reference are already in place.
                    foreach (IAECMaterial material in result.Materials)
                    {
                        ((AECMaterial)material).OnReconstructReferences();
                    }
                }

                return result;
            }
            catch (Exception e)
            {
                // Every failure is logged and turned into a null result; the caller gets no
                // exception.
                Logging.Log(this, e);
                if (fs != null)
                    fs.Close();

                return null;
            }
            finally
            {
                backup?.Restore();
            }
        }
    };
}
