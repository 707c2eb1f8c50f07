using System;
using System.IO;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;

using Torvolio.CyCore;

using Torvolio.CyMath.Geo2D;

using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Files;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Elements;

namespace Torvolio.CaltaRa.Elements.Profile
{
	/// <summary>
	/// <see cref="ProfileLoader"/> implements file load handling for AEC profiles.
	/// </summary>
	public class ProfileLoader : ITorvolioLoader
	{
		#region Members

		private readonly FileTypeDescriptionList supportedFileTypes;

		#endregion

		#region Constructors

		public ProfileLoader() : base()
		{
			supportedFileTypes = new FileTypeDescriptionList(1);
			supportedFileTypes.Add(new FileTypeDescription(
			    ResourceHelper.GetString("strProfileFileDescription"), ".profile"));
		}

		#endregion

		#region Properties

		public virtual string Name
		{
			get
			{
				return "Torvolio Profile Loader";
			}
		}

		public virtual FileTypeDescriptionList SupportedFileTypes
		{
			get
			{
				return supportedFileTypes;
			}
		}

		public FourCC Signature
		{
			get
			{
				return ProfileWriter.CYG_CHUNK_ID_PROFILE_FILEHEAD;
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

		#region ITorvolioLoader Implementation

		/// <summary>
		/// Creates a <see cref="PreviewInfo"/> object for a specified file.
		/// </summary>
		/// <param name="file">The fully qualified path of the file.</param>
		/// <returns>The <see cref="PreviewInfo"/> object or <b>null</b> if the
		/// specified file has no supported format.</returns>
		public PreviewInfo CreatePreviewInfo(string file)
		{
			return TorvolioFile.CreatePreviewInfo(file, IOManager.IORegistry[AECManager.CustomProfileFileTypeID]);
		}

		/// <summary>
		/// Loads a BriveLin profile file.
		/// </summary>
		/// <param name="fileName">The name of the file to load. (Full path, including file extension).</param>
		/// <returns>
		/// <b>null</b> if the file load fails.
		/// </returns>
		public virtual object Load(string fileName)
		{
			Profile2 p = null;

			Stream stream = null;

			SerializationContextBackup backup = SerializationContext.BackupContext();

			try
			{
				if (!File.Exists(fileName))
					return null;

				stream = new FileStream(fileName, 
					FileMode.Open, FileAccess.Read, FileShare.Read);

				// Create new TorvolioFile and read file
				// ========================================
				using (TorvolioFile cygFile = new TorvolioFile())
				{
					if (!cygFile.Read(stream))
					{
						throw new BaseException("Reading the profile file stream failed.");
					}
			
					SerializationContext context =
						Util.DefaultFormatter.Context.Context as SerializationContext;
					if (context != null)
					{
						context.CurrentLoader = this;
						context.CurrentWriter = null;
						context.FileVersionHigh = cygFile.Header.VersionHigh;
						context.FileVersionLow = cygFile.Header.VersionLow;
					}

					// Loop through chunks, other chunks are ignored
					// ========================================
					foreach (FileChunk chunk in cygFile.Chunks)
					{
						// Only the system object chunk is read; if there are several, the last
						// profile wins.
						if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_SYSTEM_OBJECT)
						{
							p = TorvolioFile.DecodeSystemObjectChunk(chunk) as Profile2;

							if (p == null)
							{
								throw new BaseNullReferenceException("Reading profile failed.");
							}

							// Removes unnecessary points (always!)
							// ========================================
							Poly2 poly2 = p.profile as Poly2;
							if (poly2 != null)
							{
								// Redundant points are removed on every load, so a loaded outline
								// can have fewer points than the saved one.
								poly2.RemoveUnnecessaryPoints();
							}
						}
					} // foreach (FileChunk...)
				}
				stream.Close();

				// Returns null when the file held no system object chunk.
				return p;
			}
			catch (Exception ex)
			{
				Torvolio.PrilaZo.Logging.Log(this, ex);

				if (stream != null)
				{
					stream.Close();
				}
				
				// Any read or decode failure is logged and reported as null instead of thrown.
				return null;
			}
			finally
			{
				// Restores the serialization context changed during the read, even on failure.
				if (backup != null)
					backup.Restore();
			}
		}
		#endregion

		#region Public static methods

		/// <summary>
		/// Without a profile category the path is returned as given.
		/// </summary>
		public static string GetAbsoluteProfilePath(string relativePath)
		{	
			IFileTypeCategory cat = IOManager.IOCategories[AECCategoryType.Profiles];
			if (cat != null)
			{
				return cat.DefaultPaths.GetAbsolutePath(relativePath);
			}
			else
			{
				return relativePath;
			}
		}
		
		/// <summary>
		/// Returns null for an empty path or an absolute path to a file that does not exist; falls
		/// back to the absolute path when it lies outside the default folders.
		/// </summary>
		public static string GetRelativeProfilePath(string absolutePath)
		{
			if (String.IsNullOrEmpty(absolutePath))
				return null;

			string pp = null;
			if (PathListItem.IsRelativePath(absolutePath))
			{
				return absolutePath;
			}
			else if (File.Exists(absolutePath))
			{
				IFileTypeCategory cat = IOManager.IOCategories[AECCategoryType.Profiles];
				if (cat != null)
				{
					pp = cat.DefaultPaths.GetRelativePath(absolutePath);
					if (pp == null)
						pp = absolutePath;
				}
				else
				{
					pp = absolutePath;
				}
			}

			return pp;
		}

		#endregion
	}
}
