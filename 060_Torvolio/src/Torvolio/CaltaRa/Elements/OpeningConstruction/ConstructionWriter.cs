/*
 * Saves an opening construction to a chunked file. Write checks its input and, if enabled, renders
 * a preview bitmap of the active view. It then points the shared serialization context at this
 * writer and the file version, and writes a header, the construction chunk and an optional preview
 * chunk. CreateConstructionChunk serializes the construction into memory and stores it with a
 * length prefix. The constructor registers the ".con" file type and the preview options that Write
 * reads back. The serialization context is backed up before it is changed and restored in finally,
 * so its settings do not outlast the call.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Serialization;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Util = Torvolio.PrilaZo.Serialization.Util;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    /// <summary>
    /// Writes construction files.
    /// </summary>
    public class ConstructionWriter : Writer, IConstructionWriter
    {
        #region IConstructionWriter Members

        /// <see cref="IConstructionWriter.Write"/>
        public virtual bool Write(Construction construction, string fileName)
        {
            // A null construction throws, but an empty file name only returns false.
            if (construction == null)
                throw new BaseArgumentNullException("construction");
            if (String.IsNullOrEmpty(fileName))
                return false;

            string validFileName = ValidateFileExtension(fileName);
            FileChunk previewChunk = null;
            IViewMap map = Application.ActiveViewMap as IViewMap;
            // The options are unboxed with direct casts, so WithPreview, PreviewWidth,
            // PreviewHeight and Name have to be registered; the constructor adds them. No preview
            // is made when there is no active view map.
            if ((bool)WriterOptions["WithPreview"] && map != null)
            {
                // Preview errors are logged and swallowed, and the file is still written without a
                // preview chunk.
                try
                {
                    System.Drawing.Bitmap bitmap = map.GetImage((int)WriterOptions["PreviewWidth"], (int)WriterOptions["PreviewHeight"]) as System.Drawing.Bitmap;
                    if (bitmap != null)
                    {
                        previewChunk = TorvolioFile.CreatePreviewChunk(bitmap, (string)WriterOptions["Name"], validFileName);
                        bitmap.Dispose();
                    }
                }
                catch (System.Exception e)
                {
                    Logging.Log(this, "Write", e.ToString(), LoggingType.Error);
                }
            }
            // This backup is restored in finally on every path, including the early return false
            // and exceptions, so the context changes below stay local to this write.
            SerializationContextBackup backup = SerializationContext.BackupContext();
            System.IO.Stream stream = null;
            try
            {
                // FileMode.Create truncates an existing file of the same name.
                stream = new System.IO.FileStream(validFileName, System.IO.FileMode.Create);
                using (TorvolioFile vectorFile = new TorvolioFile())
                {
                    // The header carries the same signature and version as the Signature,
                    // VersionHigh and VersionLow properties, which gives version 0.2.
                    vectorFile.Header.Signature = CYG_CHUNK_ID_OPENINGCONSTRUCTION_FILEHEAD;
                    vectorFile.Header.VersionHigh = VersionHigh;
                    vectorFile.Header.VersionLow = VersionLow;
                    // Serialized objects can read the current writer and version from this
                    // context; ElementBase.GetObjectData, for example, checks CurrentWriter for a
                    // compatibility option. When the context is not a SerializationContext, this
                    // step is skipped.
                    SerializationContext context = Util.DefaultFormatter.Context.Context as SerializationContext;
                    if (context != null)
                    {
                        context.CurrentLoader = null;
                        context.CurrentWriter = this;
                        context.FileVersionHigh = vectorFile.Header.VersionHigh;
                        context.FileVersionLow = vectorFile.Header.VersionLow;
                    }

                    // The construction chunk goes first and the preview second. If the
                    // construction chunk fails the write fails.
                    FileChunk bsChunk = CreateConstructionChunk(construction);
                    // Returning here still disposes vectorFile, and finally closes the stream and
                    // restores the context.
                    if (bsChunk == null)
                        return false;
                    vectorFile.Chunks.Add(bsChunk);
                    if (previewChunk != null)
                        vectorFile.Chunks.Add(previewChunk);

                    vectorFile.Write(stream);
                }
                stream.Close();
                return true;
            }
            catch (System.Exception e)
            {
                // Any failure while creating or writing the file is logged and reported as false
                // instead of being rethrown.
                Logging.Log(this, e);
                return false;
            }
            finally
            {
                if (stream != null)
                    stream.Close();
                if (backup != null)
                    backup.Restore();
            }
        }

        #endregion

        #region Properties

        /// <see cref="Util.INamed.Name"/>
        public override string Name
        {
            get
            {
                return "BriveLin Construction Writer";
            }
        }

        /// <see cref="IWriter.Signature"/>
        public FourCC Signature
        {
            get
            {
                return CYG_CHUNK_ID_OPENINGCONSTRUCTION_FILEHEAD;
            }
        }

        /// <see cref="IWriter.VersionHigh"/>
        public int VersionHigh
        {
            get
            {
                return 0;
            }
        }

        /// <see cref="IWriter.VersionLow"/>
        public int VersionLow
        {
            get
            {
                return 2;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Creates a file chunk holding a serialized construction.
        /// </summary>
        /// <param name="b">The construction.</param>
        /// <returns>A file chunk.</returns>
        private FileChunk CreateConstructionChunk(Construction b)
        {
            // chunk is declared outside the try so the catch can close and dispose a partly
            // written chunk.
            FileChunk chunk = null;
            try
            {
                chunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_OPENING_CONSTRUCTION);
                System.IO.BinaryWriter bw = chunk.OpenWrite();

                System.IO.MemoryStream ms = new System.IO.MemoryStream();
                // The data is serialized into memory first so its length is known before writing.
                // The chunk holds a 32-bit length followed by that many bytes; a 1200-byte result
                // is written as 1200 and then 1200 bytes.
                Util.DefaultFormatter.Serialize(ms, b);

                bw.Write((int)(ms.Length));
                // GetBuffer can be longer than the data, so only ms.Length bytes are written.
                bw.Write(ms.GetBuffer(), 0, (int)(ms.Length));
                ms.Close();
                chunk.Close();
                return chunk;
            }
            catch (System.Exception e)
            {
                Logging.Log(this, "CreateConstructionChunk", e.ToString(), LoggingType.Error);
                if (chunk != null)
                {
                    chunk.Close();
                    chunk.Dispose();
                }
                // A null result makes Write return false.
                return null;
            }
        }

        #endregion

        #region Members

        /// <summary>
        /// Four-character code written as the file header signature and also returned by Signature.
        /// </summary>
        public static FourCC CYG_CHUNK_ID_OPENINGCONSTRUCTION_FILEHEAD = new FourCC("OCON");

        /// <summary>
        /// The default preview size in pixels is handed to WriterOptions in the constructor.
        /// </summary>
        private const int DefaultPreviewWidth = 64;

        private const int DefaultPreviewHeight = 64;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ConstructionWriter"/> class.
        /// </summary>
        public ConstructionWriter()
            : base(1)
        {
            // Registers the ".con" extension with a localized description.
            SupportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strOpeningConstructionFileDescription"), ".con"));

            WriterOptions.AddDefaultPreviewProperties(true, DefaultPreviewWidth, DefaultPreviewHeight);
            WriterOptions.AddPreviewNameProperty("");
        }

        #endregion
    }
}
