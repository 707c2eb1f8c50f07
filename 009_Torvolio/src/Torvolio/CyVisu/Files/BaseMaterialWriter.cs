using System;
using System.IO;
using System.Drawing;
using System.Collections.Specialized;
using System.Collections.Generic;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Globalization;
using Torvolio.PrilaZo.IO;

using Torvolio.CyMath;

using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Files
{
  /// <summary>
  /// Writes materials to .mat files.
  /// </summary>
  public class BaseMaterialWriter : Writer, IMaterialWriter
  {
    /// <summary>
    /// The base is given capacity for one file type, filled with ".mat" below.
    /// </summary>
    public BaseMaterialWriter() :
      base(1)
    {
      this.SupportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strMatFileDescription"), ".mat"));
    }


    /// <summary>
    /// Accessor methods for the material name of this IMaterialWriter instance.
    /// </summary>
    public string MaterialName
    {
      get { return this.mMaterialName; }
      set { this.mMaterialName = value; }
    }

    /// <summary>
    /// Accessor methods for the include textures member indicating how (and if) textures
    /// should be included with the .mat
    /// </summary>
    public FileEmbeddingType IncludeTextures
    {
      get { return this.mIncludeTextures; }
      set { this.mIncludeTextures = value; }
    }

    /// <summary>
    /// Accessor methods for the preview width member indicating the width of the preview
    /// image that will be written with the .mat file.
    /// </summary>
    public int PreviewWidth
    {
      get { return this.mPreviewWidth; }
      set { this.mPreviewWidth = value; }
    }

    /// <summary>
    /// Accessor methods for the preview height member indicating the height of the preview
    /// image that will be written with the .mat file.
    /// </summary>
    public int PreviewHeight
    {
      get { return this.mPreviewHeight; }
      set { this.mPreviewHeight = value; }
    }

    /// <summary>
    /// Accessor methods for the with preview member indicating whether a preview image
    /// should be written with the .mat file or not.
    /// </summary>
    public bool WithPreview
    {
      get { return this.mWithPreview; }
      set { this.mWithPreview = value; }
    }

    /// <summary>
    /// The unique name of the writer.
    /// </summary>
    public override string Name
    {
      get { return "BriveLin BaseMaterial Writer"; }
    }

    /// <summary>
    /// Writes a given IMaterial to a file. Implements the IMaterialWriter interface.
    /// </summary>
    /// <param name="mat">The IMaterial which should be written.</param>
    /// <param name="fileName">The file the IMaterial should be written to.</param>
    /// <returns>Returns a bool indicating the success of the operation.</returns>
    bool IMaterialWriter.Write(IMaterial mat, string fileName)
    {
      if (mat == null)
        throw new BaseArgumentNullException("mat");
      // A null or empty name returns false instead of throwing.
      if (fileName == null || fileName == string.Empty)
        return false;

      // the file name is here very important because the type
      // determines the decoding method
      this.ValidateFileExtension(fileName);

      Stream lStream = null;

      try
        {
          // FileMode.Create truncates an existing file, so it is deleted on failure rather than
          // left partly written.
          lStream = new FileStream(fileName, FileMode.Create);
          bool lRetCode = ((IMaterialWriter)this).Write(mat, lStream);
          lStream.Close();

          // remove the target file on error
          if (!lRetCode && File.Exists (fileName))
            File.Delete (fileName);

          return lRetCode;
        }
      catch
        {
          if (lStream != null)
            lStream.Close();
          if (File.Exists (fileName))
            File.Delete(fileName);

          return false;
        }
    }

    /// <summary>
    /// Writes a given IMaterial to a stream. Implements the IMaterialWriter interface.
    /// </summary>
    /// <param name="mat">The IMaterial which should be written.</param>
    /// <param name="inStream">The stream the IMaterial should be written to as opened Stream.</param>
    /// <returns>Returns a bool indicating the success of the operation.</returns>
    bool IMaterialWriter.Write(IMaterial mat, Stream inStream)
    {
      // store the material as ds file
      try
        {
          using (TorvolioFile lTorvolioFile = new TorvolioFile())
            {
              // Signature and version 1.0 must match what BaseMaterialLoader reports, or the file
              // would not be recognised as a material.
              lTorvolioFile.Header.Signature    = TorvolioChunkIDs.CYG_CHUNK_ID_MAT_FILEHEAD;
              lTorvolioFile.Header.VersionHigh  = 1;
              lTorvolioFile.Header.VersionLow   = 0;

              // the item header, there is always exactly one item to transfer
              StringCollection lItemNames = new StringCollection();
              lItemNames.Add(mat.Name);

              // the material chunk
              FileChunk lMat = CygFile.CreateMaterialChunk(mat);
              if (lMat == null)
                throw new IOException();
              lTorvolioFile.Chunks.Add(lMat);

              // texture
              if (mat.HasTexture)
                {
                  lMat = CygFile.CreateTextureChunk(mat.BaseTexture, this.mIncludeTextures);
                  if (lMat == null)
                    throw new IOException();
                  lTorvolioFile.Chunks.Add(lMat);
                }

              // normal map (if it is different from the base texture)
              if (mat.HasNormalMap)
                {
                  // A normal map that is the same object as the base texture is written once; the
                  // loader then finds it by its GUID.
                  if (mat.NormalMap != mat.BaseTexture)
                    {
                      lMat = CygFile.CreateTextureChunk(mat.NormalMap, this.mIncludeTextures);
                      if (lMat == null)
                        throw new IOException();
                      lTorvolioFile.Chunks.Add(lMat);
                    }
                }

              // preview picture, if we should do so
              if (this.mWithPreview)
                {
                  // A preview failure is swallowed here and the file is written without the
                  // preview.
                  Bitmap lBmp = null;
                  try
                    {
                      lBmp = SceneManager.CreatePreviewForMaterial(mat, this.mPreviewWidth, this.mPreviewHeight);
                      if (lBmp == null)
                        throw new IOException();

                      // check if we have other name entries
                      Dictionary<int,string> lNames = null;

                      // Localised names, when present, are stored in the preview keyed by culture
                      // LCID; otherwise only mat.Name is stored.
                      DictionaryEntryList lNameEntries = Dictionary.GetEntries(mat.NameGUID);
                      if (lNameEntries.Count > 0)
                        {
                          lNames = new Dictionary<int,string>(lNameEntries.Count);
                          foreach (DictionaryEntry lEntry in lNameEntries)
                            lNames.Add(lEntry.EntryCultureLCID, lEntry.EntryValue);
                        }
                      
                      if (lNames != null)
                        lMat = TorvolioFile.CreatePreviewChunk(lBmp, lNames);
                      else
                        lMat = TorvolioFile.CreatePreviewChunk(lBmp, mat.Name);

                      if (lMat == null)
                        throw new IOException();
                      lTorvolioFile.Chunks.Add(lMat);
                      
                      // Not reached if a preview step throws; the finally below then disposes
                      // the bitmap.
                      lBmp.Dispose();
                    }
                  catch
                    {
                      // we continue if we haven't been able to write the preview
                      // picture since it is obviously the only thing node that can't
                      // be written!
                    }
                  finally
                    {
                      if (lBmp != null)
                        lBmp.Dispose();
                    }
                }
              
              // string chunk: put all strings into the chunk(s).
              // we create a local write identifier for every locale found in the strings
              foreach (DictionaryEntryList lDEs in Dictionary.SplitListByLocale(Dictionary.GetEntries(mat.NameGUID)))
                {
                  // Each list from the split holds one locale, so the LCID of its first entry
                  // stands for the whole chunk.
                  lMat = TorvolioFile.CreateStringChunk(lDEs[0].EntryCultureLCID, lDEs);
                  if (lMat == null)
                    throw new IOException();
                  lTorvolioFile.Chunks.Add(lMat);
                }

              // write to stream
              lTorvolioFile.Write(inStream);
            }
          // Any exception in building or writing the file gives false, and the file overload then
          // deletes the target.
          return true;
        }
      catch
        {
          return false;
        }
    }

    /// <summary>
    /// Member variable holding the material name of this IMaterialWriter instance.
    /// </summary>
    private string mMaterialName = "";
    /// <summary>
    /// Member variable holding the include textures meber for this IMaterialWriter instance.
    /// </summary>
    private FileEmbeddingType mIncludeTextures = FileEmbeddingType.NotCompressed;
    /// <summary>
    /// Member variable holding the preview width for this IMaterialWriter instance.
    /// </summary>
    private int mPreviewWidth = 64;
    /// <summary>
    /// Member variable holding the preview height for this IMaterialWriter instance.
    /// </summary>
    private int mPreviewHeight = 64;
    /// <summary>
    /// Member variable holding the where preview flag for this IMaterialWriter instance.
    /// </summary>
    private bool mWithPreview = true;
  }
}
