/*
 * Reads opening-construction files (.con, version 0.2) from disk. Load parses the chunked file,
 * records this loader and the file's version in the shared serialization context, and deserializes
 * each opening-construction chunk through ReadConstructionChunk. It restores the prior context
 * afterwards. CheckFileVersion lets deserialization constructors, such as Casement's, ask whether
 * the file being read through this loader is new enough.
 */
using System;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using System.IO;
using System.Runtime.Serialization;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
  public class ConstructionLoader : IConstructionLoader, ILoader, ITorvolioLoader, ILoaderPreviewProvider
  {
    private readonly FileTypeDescriptionList fileTypes = new FileTypeDescriptionList(1);

    public ConstructionLoader()
    {
      this.fileTypes.Add((IFileTypeDescription) new FileTypeDescription(ResourceHelper.GetString("strOpeningConstructionFileDescription"), ".con"));
    }

    public virtual string Name
    {
      get
      {
        return "Torvolio Construction Loader";
      }
    }

    public virtual FileTypeDescriptionList SupportedFileTypes
    {
      get
      {
        return this.fileTypes;
      }
    }

    public FourCC Signature
    {
      get
      {
        return ConstructionWriter.CYG_CHUNK_ID_OPENINGCONSTRUCTION_FILEHEAD;
      }
    }

    public int VersionHigh
    {
      get
      {
        return 0;
      }
    }

    public int VersionLow
    {
      get
      {
        return 2;
      }
    }

    public PreviewInfo CreatePreviewInfo(string file)
    {
      return TorvolioFile.CreatePreviewInfo(file, IOManager.IORegistry[AECManager.CustomOpeningConstructionFileTypeID]);
    }

    /// <summary>
    /// Returns null when the file is missing, no construction chunk exists, or anything fails, and
    /// each failure is logged. If several construction chunks exist, the last one read wins.
    /// </summary>
    public virtual Construction Load(string fileName)
    {
      Construction construction = (Construction) null;
      Stream stream = (Stream) null;
      // The context is backed up before it is modified and restored in finally, so the loader and
      // version numbers set below apply only while this file is read.
      SerializationContextBackup contextBackup = SerializationContext.BackupContext();
      try
      {
        if (!File.Exists(fileName))
          return (Construction) null;
        stream = (Stream) new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
        using (TorvolioFile torvolioFile = new TorvolioFile())
        {
          if (!((ChunkedFile) torvolioFile).Read(stream))
            throw new BaseException("Reading the construction file stream failed.");
          SerializationContext context = Util.DefaultFormatter.Context.Context as SerializationContext;
          if (context != null)
          {
            // CheckFileVersion relies on CurrentLoader being this type and on these version
            // numbers, so they must be set before any chunk is deserialized.
            context.CurrentLoader = (ILoader) this;
            context.CurrentWriter = (IWriter) null;
            context.FileVersionHigh = torvolioFile.Header.VersionHigh;
            context.FileVersionLow = torvolioFile.Header.VersionLow;
          }
          foreach (FileChunk chunk in (IFileChunkCollection) ((ChunkedFile) torvolioFile).Chunks)
          {
            if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_OPENING_CONSTRUCTION)
            {
              construction = this.ReadConstructionChunk(chunk);
              if (construction == null)
                throw new BaseNullReferenceException("Reading a construction chunk failed.");
            }
          }
        }
        stream.Close();
        return construction;
      }
      catch (Exception ex)
      {
        Logging.Log((object) this, ex);
        if (stream != null)
          stream.Close();
        return (Construction) null;
      }
      finally
      {
        if (contextBackup != null)
          contextBackup.Restore();
      }
    }

    /// <summary>
    /// A chunk holds an Int32 byte count followed by that many bytes, which the default formatter
    /// deserializes into one Construction. Any exception yields null after a debug log.
    /// </summary>
    private Construction ReadConstructionChunk(FileChunk b)
    {
      try
      {
        BinaryReader binaryReader = b.OpenRead();
        int count = binaryReader.ReadInt32();
        MemoryStream memoryStream = new MemoryStream(binaryReader.ReadBytes(count));
        Construction deserialize = (Construction) Util.DefaultFormatter.Deserialize((Stream) memoryStream);
        memoryStream.Close();
        b.Close();
        return deserialize;
      }
      catch (SerializationException ex)
      {
        Logging.Log((object) this, "ReadConstructionChunk", ex.ToString(), LoggingType.Debug);
        return (Construction) null;
      }
      catch (Exception ex)
      {
        Logging.Log((object) this, "ReadConstructionChunk", ex.ToString(), LoggingType.Debug);
        return (Construction) null;
      }
      finally
      {
        b.Close();
      }
    }

    /// <summary>
    /// True when the context's loader is a ConstructionLoader and its file meets the minimum: a
    /// higher major version always passes, and an equal major needs the minor to reach
    /// minVersionLow. With a minimum of 0.2, files 0.2 and 1.0 pass and 0.1 fails.
    /// </summary>
    public static bool CheckFileVersion(StreamingContext context, int minVersionHigh, int minVersionLow)
    {
      SerializationContext serializationContext = context.Context as SerializationContext;
      if (serializationContext == null || !(serializationContext.CurrentLoader is ConstructionLoader) || (serializationContext.FileVersionLow < minVersionLow || serializationContext.FileVersionHigh < minVersionHigh) && serializationContext.FileVersionHigh <= minVersionHigh)
        return false;
      return true;
    }
  }
}
