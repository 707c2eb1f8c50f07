/*
 * Writes a Profile2 object to a ".profile" container file. The file holds a header with the PRFL
 * signature and version 0.1, then an encoded profile chunk, then a preview chunk when the
 * WithPreview option is set and a bitmap is given. While the profile is encoded, the shared
 * serialization context points at this writer and the file version. That context is restored from
 * a backup on every exit path.
 */
using System;
using System.IO;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CaltaRa.Elements.Profile;

public class ProfileWriter : Writer, ITorvolioWriter
{
	private const int cyPreviewW = 64;
	private const int cyPreviewH = 64;

	public static FourCC CYG_CHUNK_ID_PROFILE_FILEHEAD = new FourCC("PRFL");

	public ProfileWriter()
		: base(1)
	{
		SupportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strProfileFileDescription"), ".profile"));
		// Preview is on by default at 64 by 64; the Name option starts empty and becomes the
		// preview chunk's name.
		base.WriterOptions.AddDefaultPreviewProperties(withPreview: true, 64, 64);
		base.WriterOptions.AddPreviewNameProperty("");
	}

	public override string Name => "BriveLin Profile Writer";

	public FourCC Signature => CYG_CHUNK_ID_PROFILE_FILEHEAD;

	public int VersionHigh => 0;

	public int VersionLow => 1;

	public virtual bool Write(object obj, string fileName)
	{
		return Write(obj, fileName, null);
	}

	/// <summary>
	/// Only a non-Profile2 or null obj throws; an empty file name, an unencodable profile or any
	/// exception while writing returns false.
	/// </summary>
	public virtual bool Write(object obj, string fileName, System.Drawing.Image previewImage)
	{
		Profile2 profile2 = obj as Profile2;
		if (profile2 == null)
		{
			throw new BaseArgumentException("obj", "Given object has not the type 'Profile2'.");
		}
		if (string.IsNullOrEmpty(fileName))
		{
			return false;
		}
		string fileName2 = ValidateFileExtension(fileName);
		FileChunk fileChunk = null;
		if ((bool)base.WriterOptions["WithPreview"])
		{
			try
			{
				if (previewImage is System.Drawing.Bitmap bitmap)
				{
					fileChunk = TorvolioFile.CreatePreviewChunk(bitmap, (string)base.WriterOptions["Name"], fileName2);
					// The caller's bitmap is disposed here, so it cannot be reused after the call.
					bitmap.Dispose();
				}
			}
			catch (Exception ex)
			{
				// A failed preview is only logged, and the profile is still written without it.
				Logging.Log(this, ex);
			}
		}
		// The backup is taken before the context is changed, so the finally block undoes the
		// changes even on the early return false.
		SerializationContextBackup serializationContextBackup = SerializationContext.BackupContext();
		try
		{
			using FileStream fileStream = new FileStream(fileName2, FileMode.Create);
			using (TorvolioFile torvolioFile = new TorvolioFile())
			{
				torvolioFile.Header.Signature = CYG_CHUNK_ID_PROFILE_FILEHEAD;
				torvolioFile.Header.VersionHigh = 0;
				torvolioFile.Header.VersionLow = 1;
				if (Util.DefaultFormatter.Context.Context is SerializationContext serializationContext)
				{
					serializationContext.CurrentLoader = null;
					serializationContext.CurrentWriter = this;
					serializationContext.FileVersionHigh = torvolioFile.Header.VersionHigh;
					serializationContext.FileVersionLow = torvolioFile.Header.VersionLow;
				}
				// A profile that cannot be encoded fails the write.
				FileChunk fileChunk2 = TorvolioFile.EncodeSystemObjectChunk(profile2);
				if (fileChunk2 == null)
				{
					return false;
				}
				// The profile chunk is always added before the optional preview chunk.
				torvolioFile.Chunks.Add(fileChunk2);
				if (fileChunk != null)
				{
					torvolioFile.Chunks.Add(fileChunk);
				}
				torvolioFile.Write(fileStream);
			}
			fileStream.Close();
			return true;
		}
		catch (Exception ex2)
		{
			Logging.Log(this, ex2);
			return false;
		}
		finally
		{
			serializationContextBackup?.Restore();
		}
	}
}
