using System;
using System.Net;
using System.IO;
using System.Collections.Generic;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Globalization;

using Torvolio.CyMath;

using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Files
{
  /// <summary>
  /// Loads the CyVisu base materials.
  /// </summary>
  public class BaseMaterialLoader : IMaterialLoader
  {
    /// <summary>
    /// Constructor.
    /// </summary>
    public BaseMaterialLoader() : base()
    {
      // One file type, ".mat", with its localised description.
      this.mFileTypes = new FileTypeDescriptionList(1);
      this.mFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strMatFileDescription"), ".mat"));
    }

    /// <summary>
    /// The unique name of the loader.
    /// </summary>
    string ILoader.Name
    {
      get
      {
        return "Torvolio BaseMaterial Loader";
      }
    }

    /// <summary>
    /// The FileTypeDescriptionList with all supported files.
    /// </summary>
    FileTypeDescriptionList ILoader.SupportedFileTypes
    {
      get
      {
        return this.mFileTypes;
      }
    }

    /// <summary>
    /// Returns the file signature used by this loader.
    /// </summary>
    public FourCC Signature
    {
      get { return TorvolioChunkIDs.CYG_CHUNK_ID_MAT_FILEHEAD; }
    }

    /// <summary>
    /// Returns the high part of the version number supported by this loader.
    /// </summary>
    public int VersionHigh
    {
      get { return 1; }
    }

    /// <summary>
    /// Returns the low part of the version number supported by this loader.
    /// </summary>
    public int VersionLow
    {
      get { return 0; }
    }

    /// <summary>
    /// Create PreviewInfo.
    /// </summary>
    /// <param name="file">Full path to the file to get the preview info from.</param>
    /// <returns>Returns a PreviewInfo which indicates the preview info status.</returns>
    public PreviewInfo CreatePreviewInfo(string file)
    {
      return TorvolioFile.CreatePreviewInfo(file, CyFileType.Material);
    }

    /// <summary>
    /// Loads a a texture from a given file. Implements the IMaterialLoader interface.
    /// </summary>
    /// <param name="fileName">The file the texture should be loaded from.</param>
    /// <returns>Returns a IMaterial loaded from the given file.</returns>
    IMaterial IMaterialLoader.Load(string fileName)
    {
      Stream  lStream = null;

      // Any failure, including a network or read error, ends in null with the stream closed, and
      // the caller gets no exception.
      try
        {
          // load the file content into a (new) memory stream
          if (PathListItem.IsNetworkPath(fileName))
            {
              // must be done this way
              WebRequest req = WebRequest.Create(fileName);
              // Network reads give up after 2000 ms.
              req.Timeout = 2000;
              using (WebResponse response = req.GetResponse())
                {
                  lStream = new MemoryStream();
                  using (Stream str = response.GetResponseStream())
                    {
                      byte[] lBuffer = new byte[4096];
                      int    lCount  = 0;
                      // The response is buffered fully into memory because the stream loader needs a
                      // stream it can rewind; it is set back to position 0 after the copy.
                      do
                        {
                          lCount = str.Read(lBuffer, 0, 4096);
                          lStream.Write(lBuffer, 0, lCount);
                        }
                      while (lCount > 0);
                    }
                }
              lStream.Seek(0, SeekOrigin.Begin);
            }
          else
            {
              // A missing local file gives null without throwing.
              if (!System.IO.File.Exists(fileName))
                return null;
              lStream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
            }

          // .. and pass it to the load method
          IMaterial lTex = ((IMaterialLoader)this).Load(lStream);
          lStream.Close();
          return lTex;
        }
      catch
        {
          if (lStream != null)
            lStream.Close();
          return null;
        }
    }

    /// <summary>
    /// Creates and reads the IMaterial from a given Stream. Implements the IMaterialLoader interface.
    /// </summary>
    /// <param name="inStream">IMaterial to load the texture from as open Stream.</param>
    /// <returns>Returns a IMaterial loaded from the given Stream.</returns>
    IMaterial IMaterialLoader.Load(Stream inStream)
    {
      IMaterial     lReMaterial = null;
      // On failure the stream is moved back here so the caller can try another reader.
      long          lStartPos   = inStream.Position;

      // load it from a ds stream
      try
        {
          using (TorvolioFile lTorvolioFile = new TorvolioFile())
            {
              if (!lTorvolioFile.Read(inStream))
                throw new System.IO.IOException();

              // parse the chunks
              Guid          lBaseGuid1 = Guid.Empty;
              Guid          lNormGuid2 = Guid.Empty;
              Guid          lNameGuid  = Guid.Empty;
              Guid          lTex1TexId = Guid.Empty;
              ITexture[]    lTex       = new ITexture[2];
              Guid[]        lTexId     = new Guid[2];
              int           lTexCnt    = 0;
              DictionaryEntryList lStrings = null;
              foreach (FileChunk curChunk in lTorvolioFile.Chunks)
                {
                  // Only the first material chunk is used; any later ones are ignored.
                  if (lReMaterial == null && curChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_MATERIAL)
                    {
                      // material chunk
                      lReMaterial = CygFile.DecodeMaterialChunk(curChunk, out lTex1TexId, out lBaseGuid1, out lNormGuid2, out lNameGuid, false, out _);
                      if (lReMaterial == null)
                        throw new System.IO.IOException();
                    }
                  else if (lTexCnt < 2 && curChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_TEXTURE)
                    {
                      // texture chunk
                      Guid lTexGuid;
                      ITexture lT = CygFile.DecodeTextureChunk(curChunk, out lTexGuid, true);
                      if (lT == null)
                        throw new System.IO.IOException();
                      
                      lTex[lTexCnt]   = lT;
                      lTexId[lTexCnt] = lTexGuid;

                      lTexCnt++;
                    }
                  else if (curChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_STRINGS)
                    {
                      // string chunk
                      DictionaryEntryList lEs = TorvolioFile.DecodeStringChunk(curChunk);
                      // All string chunks are merged into one list.
                      if (lStrings == null)
                        lStrings = lEs;
                      else
                        lStrings.AddRange(lEs);
                    }
                }

              // must have found the material
              if (lReMaterial == null)
                throw new System.IO.IOException();

              // assign the textures if
              // a) the material has any
              // b) the textures could be read
              if (lBaseGuid1 != Guid.Empty)
                {
                  // Textures are matched to their slot by GUID rather than by chunk order; a GUID
                  // with no matching chunk leaves that slot unset.
                  if (lTexId[0] == lBaseGuid1)
                    lReMaterial.BaseTexture = lTex[0];
                  else if (lTexId[1] == lBaseGuid1)
                    lReMaterial.BaseTexture = lTex[1];
                }
              if (lNormGuid2 != Guid.Empty)
                {
                  if (lTexId[0] == lNormGuid2)
                    lReMaterial.NormalMap = lTex[0];
                  else if (lTexId[1] == lNormGuid2)
                    lReMaterial.NormalMap = lTex[1];
                }

              // the material has a GUID "containing" a string (for multilingual source information)
              // we use that guid as primary source for strings and overwrite the material members
              if (lStrings != null)
                {
                  foreach (DictionaryEntry lDE in lStrings)
                    {
                      // Only strings for the name GUID found in the file are kept, and they are
                      // registered under the material's own NameGUID.
                      if (lDE.EntryGuid == lNameGuid)
                        Dictionary.AddEntry(lReMaterial.NameGUID, lDE.EntryValue, lDE.EntryCultureLCID);
                    }
                }

              return lReMaterial;
            }
        }
      catch
        {
          // A material created before the error has its reference count lowered so it is not kept
          // alive by this failed load.
          if (lReMaterial != null)
            lReMaterial.ReferenceCount--;
          inStream.Position = lStartPos;
          return null;
        }
    }

    /// <summary>
    /// The file types supported.
    /// </summary>
    private FileTypeDescriptionList mFileTypes;
  }
}
