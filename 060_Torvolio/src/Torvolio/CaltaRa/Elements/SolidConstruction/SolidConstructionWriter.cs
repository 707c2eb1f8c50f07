/*
 * Saves a solid construction as a chunked TorvolioFile with the "SoCo" signature and version 0.1.
 * An optional preview image is rendered first. Then come the solid's own chunk, one chunk per
 * material, embedded texture chunks, one string chunk per locale, and the preview chunk last.
 * While writing, the serialization context names this writer and the file version, and the
 * previous context is restored afterwards. Errors while writing are logged and reported as false.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Drawing;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Globalization;
using Torvolio.PrilaZo.Serialization;

using Torvolio.CyMath.Geo2D;
using Torvolio.CySolid.Csg;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Elements.SolidConstruction;

using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Files;

namespace Torvolio.CaltaRa.Elements.SolidConstruction
{
	/// <summary>
	/// Writes solid construction files.
	/// </summary>
	class SolidConstructionWriter : Writer, ISolidConstructionWriter
	{
		#region Member variables and constants

		/// <summary>
		/// The same value is returned by Signature and written into the file header.
		/// </summary>
		public static FourCC CYG_CHUNK_ID_SOLIDCONSTRUCTION_FILEHEAD = new FourCC("SoCo");

		/// <summary>
		/// The default preview is square, 64 by 64.
		/// </summary>
		const int DefaultPreviewWidth  = 64;
		const int DefaultPreviewHeight = DefaultPreviewWidth;

		#endregion

		#region Construction

		/// <summary>
		/// Registers the .solid file type and sets up the preview and name options that Write
		/// reads.
		/// </summary>
		public SolidConstructionWriter() : base (1)
		{
			IFileTypeDescription file = new FileTypeDescription(
				Torvolio.CaltaRa.ResourceHelper.GetString("strSolidFileDescription"), ".solid");
			SupportedFileTypes.Add(file);
			WriterOptions.AddDefaultPreviewProperties(true, DefaultPreviewWidth, DefaultPreviewHeight);
			WriterOptions.AddPreviewNameProperty("");
		}

		#endregion

		#region Interface IWriter

		public override string Name
		{
			get
			{
				return "BriveLin Solid Construction Writer";
			}
		}

		#endregion

		#region Implementation of ITorvolioWriter

		public FourCC Signature
		{
			get
			{
				return CYG_CHUNK_ID_SOLIDCONSTRUCTION_FILEHEAD;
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
				return 1;
			}
		}

		#endregion

		public virtual bool Write(SolidConstructionProperties solidProps, string fileName)
		{
			if (solidProps == null)
			{
				throw new BaseArgumentNullException("solidProps");
			}

			// A null solid throws, but an empty file name only returns false.
			if (string.IsNullOrEmpty(fileName))
				return false;

			// wfn is the name actually written and stored in the preview chunk.
			string wfn = ValidateFileExtension(fileName);

			// Create preview image
			FileChunk previewChunk = null;
			// A failing preview is logged and the file is written without one.
			if ((bool)WriterOptions["WithPreview"])
			{
				// Create preview bitmap
				try 
				{
					System.Drawing.Bitmap previewImage =
						solidProps.CreatePreviewImage((int)WriterOptions["PreviewWidth"],
							(int)WriterOptions["PreviewHeight"]) as Bitmap;
					if (previewImage != null)
					{
						previewChunk = TorvolioFile.CreatePreviewChunk(previewImage, 
							(string)WriterOptions["Name"], wfn);
						previewImage.Dispose();
					}
				}
				catch (Exception ex) 
				{
					Torvolio.PrilaZo.Logging.Log(this, ex);
				}
			}

			SerializationContextBackup backup = SerializationContext.BackupContext();
			Stream stream = null;
			
			try 
			{
				// The stream is closed in finally whatever the outcome.
				stream = new FileStream(wfn, FileMode.Create);
		
				// create new TorvolioFile
				using (TorvolioFile cygFile = new TorvolioFile())
				{
					// initialize header
					cygFile.Header.Signature = CYG_CHUNK_ID_SOLIDCONSTRUCTION_FILEHEAD;
					// These must stay in step with the VersionHigh and VersionLow properties.
					cygFile.Header.VersionHigh = 0;
					cygFile.Header.VersionLow = 1;

					SerializationContext context = Util.DefaultFormatter.Context.Context as SerializationContext;

					if (context != null)
					{
						context.CurrentLoader = null;
						context.CurrentWriter = this;
						context.FileVersionHigh = cygFile.Header.VersionHigh;
						context.FileVersionLow = cygFile.Header.VersionLow;
					}

					// Collect data
					MaterialList materialList = new MaterialList();
					// Filled by each material's CollectItems below; each entry is then written as
					// its own chunk.
					TextureList textureList = new TextureList();
					DictionaryEntryList dictList = new DictionaryEntryList();

					// Create and add solid chunk
					FileChunk chunk = solidProps.CreateFileChunk();
					if (chunk != null)
					{				
						cygFile.Chunks.Add(chunk);
					}

					// Append material chunks
					foreach (IAECMaterial mat in solidProps.Materials)
					{
						((AECMaterial)mat).CollectItems(materialList, textureList, dictList);
					}
					for (int i = 0; i < materialList.Count; ++i)
					{
						chunk = CygFile.CreateMaterialChunk(materialList[i]);
						if (chunk != null)
						{				
							cygFile.Chunks.Add(chunk);
						}
					}

					// Append texture chunks
					for (int i = 0; i < textureList.Count; ++i)
					{
						// Textures are embedded, so the file does not depend on external texture
						// files.
						chunk = CygFile.CreateTextureChunk(textureList[i], FileEmbeddingType.Embedded);
						if (chunk != null)
						{	
							cygFile.Chunks.Add(chunk);
						}
					}

					// Create dictionary chunk(s)
					DictionaryEntryList[] dictEntryLists = Torvolio.PrilaZo.Globalization.Dictionary.SplitListByLocale(dictList);
					if (dictEntryLists != null)
					{
						for (int i = 0; i < dictEntryLists.Length; ++i)
						{
							DictionaryEntryList deList = dictEntryLists[i];
							// The locale of each split list is taken from its first entry.
							chunk = TorvolioFile.CreateStringChunk(deList[0].EntryCultureLCID, deList);
							if (chunk != null)
							{
								cygFile.Chunks.Add(chunk);
							}
						}
					}

					// The preview chunk is added after all data chunks.
					if (previewChunk != null)
					{
						cygFile.Chunks.Add(previewChunk);
					}

					cygFile.Write(stream);
				}

				stream.Close();

				return true;
			}

			catch (Exception ex)
			{
				// Any failure after the preview step returns false. The stream is still closed and
				// the context restored in finally.
				Torvolio.PrilaZo.Logging.Log(this, ex);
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
	}
}
