/*
 * Opens ".cyr" railing files, which are chunked Torvolio files, and turns them into a
 * RailingSegment together with the segment's materials and texture transforms. Load registers this
 * loader and the file's version in the default formatter's serialization context before
 * deserializing, and it restores the previous context afterwards, so deserialization code can call
 * CheckFileVersion. Texture chunks go straight to the SceneManager, while material and string
 * chunks are collected for post-processing. The preview methods build on Load to produce a scene
 * node from a railing file.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.IO;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Collections;
using Torvolio.CyCore;
using Torvolio.CyCore.Serialization;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Globalization;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Materials;

namespace Torvolio.CaltaRa.Elements.Railing
{
  public class RailingLoader : ITorvolioLoader, ILoader, ILoaderPreviewProvider, ILoaderPreviewNodeProvider
  {
    /// <summary>
    /// Holds one entry, the ".cyr" description, and is built once per loader.
    /// </summary>
    private readonly FileTypeDescriptionList fileTypes;
    public RailingLoader()
    {
      fileTypes = new FileTypeDescriptionList(1);
      fileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strRailingFileDescription"), ".cyr"));
    }
    public virtual string Name
    {
      get
      {
        return "Torvolio Railing Loader";
      }
    }
    public virtual FileTypeDescriptionList SupportedFileTypes
    {
      get
      {        
        return fileTypes;
      }
    }
    #region IFileHandler Members
    public FourCC Signature
    {
      get { return RailingWriter.CYG_CHUNK_ID_RAILINGSEGMENT_FILEHEAD; }
    }
    /// <summary>
    /// Together with VersionLow this reports version 0.2.
    /// </summary>
    public int VersionHigh
    {
      get { return 0; }
    }
    public int VersionLow
    {
      get { return 2; }
    }
	#endregion
    public PreviewInfo CreatePreviewInfo(string file)
	{
		return TorvolioFile.CreatePreviewInfo(file, IOManager.IORegistry[AECManager.CustomRailingFileTypeID]);
	}
    /// <summary>
    /// Returns null when the file is missing or when any step throws. In that case the exception is
    /// logged, the stream is closed, and the out lists may still be null. The out lists are set
    /// only when the segment carries materials.
    /// </summary>
    public virtual RailingSegment Load(string fileName, out AECMaterialList materials, out Transform3DList texList)
    {
      RailingSegment result = null;
      Stream s = null;
      materials = null;
      texList = null;
      PostProcessData postData = new PostProcessData();
      // Restored in the finally block, so the loader and version written into the shared context
      // below do not outlast this call.
      SerializationContextBackup ctxBackup = SerializationContext.BackupContext();
      try
      {
        if (!File.Exists(fileName))
        {
          return null;
        }
        s = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
        using (TorvolioFile file = new TorvolioFile())
        {
          if (!file.Read(s))
            throw new BaseException("Reading the railing file stream failed.");

		  SerializationContext ctx = Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Context.Context as SerializationContext;
		  if (ctx != null)
		  {
			  ctx.CurrentLoader = this;
			  ctx.CurrentWriter = null;
			  ctx.FileVersionHigh = file.Header.VersionHigh;
			  ctx.FileVersionLow = file.Header.VersionLow;
		  }

          foreach (FileChunk chunk in file.Chunks)
          {
            // If a file held several segment chunks, the last one read would be the result.
            if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_RAILING_SEGMENT)
            {
              result = ReadRailingChunk(chunk);
              if (result == null)
                throw new BaseNullReferenceException("Reading a construction chunk failed.");
            }
            else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_TEXTURE)
            {
              Guid texGuid;
              string file2;
              Torvolio.CyVisu.Public.ITexture tex = CygFile.DecodeTextureChunk(chunk, out texGuid, true, out file2);
              if (tex == null)
              {
                // The exception object is only built here, so a texture that cannot be found
                // leaves loading to continue without registering it.
                FileChunk imageChunk = (FileChunk)chunk.Clone();

                new ImageFileNotFoundException("Texture file not found.", file2)
                {
                  FileChunk = imageChunk
                };
                
              }
              else
                SceneManager.AddTexture(tex);
            }
            else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_MATERIAL)
            {
				Torvolio.CyCore.Serialization.MaterialCreationData matCreateData = new Torvolio.CyCore.Serialization.MaterialCreationData();
				matCreateData.Material = Torvolio.CyVisu.Files.CygFile.DecodeMaterialChunk(chunk, out matCreateData.MaterialGuid, out matCreateData.TextureGuid, out matCreateData.NormalGuid,
					out matCreateData.NameGuid, true, out matCreateData.AlreadyLoaded);
				postData.Materials.Add(matCreateData);
            }
            else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_STRINGS)
            {
              DictionaryEntryList table = TorvolioFile.DecodeStringChunk(chunk);
              if (postData.StringTable == null)
                postData.StringTable = table;
              else
                postData.StringTable.AddRange(table);
            }
          }
        }

        s.Close();

        // Materials are handed to the caller and then cleared from the segment only when a texture
        // list is also present. Post-processing of the collected material and string chunks runs
        // only in that case.
        if (result != null && result.Materials != null)
        {
			materials = new AECMaterialList(result.Materials);
			foreach (AECMaterial m in materials)
				m.OnReconstructReferences();

			if (result.TexList != null)
			{
				texList = new Transform3DList(result.TexList);
				result.Materials = null;
				result.TexList = null;

				postData.DoPostProcessing(null);
			}
		}

	  return result;
      }
      catch (Exception e)
      {
        Logging.Log(this, e);
        if (s != null)
          s.Close();
        return null;
      }
      finally
      {
        if (ctxBackup != null)
          ctxBackup.Restore();
      }
    }

    /// <summary>
    /// The chunk holds an int32 byte count followed by that many bytes of formatter data. Any
    /// failure is logged and gives null, which Load turns into an exception. The chunk is closed in
    /// every case.
    /// </summary>
    private RailingSegment ReadRailingChunk(FileChunk chunk)
    {
      try
      {
        BinaryReader reader = chunk.OpenRead();
        int dataSize = reader.ReadInt32();
        MemoryStream memStream = new MemoryStream(reader.ReadBytes(dataSize));
        RailingSegment pl = (RailingSegment)Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Deserialize(memStream);
        memStream.Close();
        chunk.Close();
        return pl;
      }
      catch (SerializationException se)
      {
        Logging.Log(this, "ReadRailingChunk", se.ToString(), LoggingType.Error);
        return null;
      }
      catch (Exception e)
      {
        Logging.Log(this, "ReadRailingChunk", e.ToString(), LoggingType.Error);
        return null;
      }
      finally
      {
        chunk.Close();
      }
    }

    /// <summary>
    /// Checks the file version with a given minimum version.
    /// </summary>
    /// <param name="context">a streaming context created from a SerializationContext</param>
    /// <param name="minVersionHigh">the minimum high version</param>
    /// <param name="minVersionLow">the minimum low version</param>
    public static bool CheckFileVersion(StreamingContext context, int minVersionHigh, int minVersionLow)
    {
      // Returns true only while a RailingLoader is loading. For a minimum of 0.2, file 0.3 passes,
      // file 0.1 fails (1 < 2 and 0 is not > 0), and file 1.0 passes because its high version is
      // larger.
      SerializationContext sctx = (context.Context as SerializationContext);
      return sctx != null
        && sctx.CurrentLoader is RailingLoader
        && ((sctx.FileVersionLow >= minVersionLow && sctx.FileVersionHigh >= minVersionHigh) || sctx.FileVersionHigh > minVersionHigh);
    }

    public static SceneNode LoadNode(byte[] objectData)
    {
      // The name "x.cyg" is used only to find the loader registered for the .cyg extension. If
      // there is none, the result is null.
      ISceneNodeLoader loader = IOManager.IORegistry[CyFileType.Geometry].FindLoaderByExtension("x.cyg") as ISceneNodeLoader;

      SceneNode result = null;

      if (loader != null)
      {
        MemoryStream memStream = new MemoryStream(objectData);
        result = loader.Load(memStream) as SceneNode;
      }

      return result;
    }

    /// <summary>
    /// It works on a copy of the registered railing properties, or on fresh ones, so loading a
    /// preview does not change the application's defaults. It copies the file's materials, texture
    /// transforms and segment into that copy. Visual materials are collected into matList, which is
    /// then passed to the preview construction.
    /// </summary>
    public ISceneNode LoadPreviewObject(string file)
    {
      BaseRailingProperties rp = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseRailing), 0)?.GetTypedObject(typeof(BaseRailingProperties)) as BaseRailingProperties;

      if (rp == null)
        rp = new BaseRailingProperties(typeof(BaseRailing), true);
      else
        rp = new BaseRailingProperties(rp);

      AECMaterialList materials;
	  Transform3DList texList;
      RailingSegment seg = Load(file, out materials, out texList);

      MaterialList matList = new MaterialList();

      if (materials != null)
      {
		  rp.Materials.CopyValuesFrom(materials);
		  rp.TextureTransformList.CopyValuesFrom(texList);
	  }

      rp.DefaultSegment.CopyValuesFrom(seg);

      rp.Materials.InstantiateVisuMaterials(false);
      rp.Materials.UpdateVisuMaterials(matList);

	  rp.CreateDefaultSegment();

      return BaseRailing.ConstructPreviewSegment(rp, matList, rp.TextureTransformList, false);
    }
  }
}
