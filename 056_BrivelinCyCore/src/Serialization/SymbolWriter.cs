using System;
using System.IO;
using System.Drawing;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// Writer for symbol files.
	/// </summary>
	public class SymbolWriter : Writer, IBrivelinWriter
	{
		#region ---- Constructor ------------------------------------------------

		/// <summary>
		/// Constructor.
		/// </summary>
		public SymbolWriter()
			: base(1)
		{
			// The returned index is not used; registering the ".cys" extension here is what
			// ValidateFileExtension relies on when saving.
			int idx = SupportedFileTypes.Add(new FileTypeDescription(
				ResourceHelper.GetString("Symbol.Dialog.Filter.CpsFiles"), ".cys"));
		}

		#endregion ---- Constructor ------------------------------------------------

		#region ---- Public properties ------------------------------------------------

		/// <summary>
		/// See <see cref="Brivelin.CyUtil.IO.IWriter.Name"/>.
		/// </summary>
		public override string Name
		{
			// This name identifies the writer and is independent of the file extension.
			get { return "CysWriter"; }
		}

		/// <summary>
		/// The file format version number (high).
		/// </summary>
		public int VersionHigh
		{
			// Together with VersionLow this is copied into the file header and into the
			// serialization context, so readers see format version 0.2.
			get { return 0; }
		}

		/// <summary>
		/// The file format version number (low).
		/// </summary>
		public int VersionLow
		{
			get { return 2; }
		}

		/// <summary>
		/// The currently used signature.
		/// </summary>
		public Torvolio.PrilaZo.IO.FourCC Signature
		{
			// The file header signature marks the file as a symbol file; a reader expecting this
			// chunk ID will not accept another signature.
			get { return TorvolioChunkIDs.CYG_CHUNK_ID_CYS_FILEHEAD; }
		}

		#endregion ---- Public properties ------------------------------------------------

		#region ---- Public methods ------------------------------------------------

		/// <summary>
		/// Saves a symbol to a file.
		/// </summary>
		/// <param name="symbol">symbol to save</param>
		/// <param name="fileName">file name</param>
		/// <returns><c>true</c> if saved successful, otherwise <c>false</c></returns>
		public virtual bool Write(PersistentSymbol symbol, string fileName)
		{
			// Saves without a preview image.
			return Write(symbol, fileName, null);
		}

		/// <summary>
		/// Saves a symbol to a file.
		/// </summary>
		/// <param name="symbol">symbol to save.</param>
		/// <param name="fileName">file name.</param>
		/// <param name="previewImage">image to save as a preview.</param>
		/// <returns><c>true</c> if saved successful, otherwise <c>false</c>.</returns>
		public virtual bool Write(PersistentSymbol symbol, string fileName, Image previewImage)
		{
			if (symbol == null)
			{
				// A null symbol is a programming error and throws, while a null or empty file name
				// only returns false.
				throw new BaseArgumentNullException("symbol");
			}
			if (fileName == null || fileName == String.Empty)
			{
				return false;
			}

			// check if the file name has the correct extension to correspond to the settings
			fileName = ValidateFileExtension(fileName);

			// Declared outside the try block so the catch handler can close the stream before
			// deleting the file.
			Stream stream = null;
			try
			{
				// write symbol into file
				stream = new FileStream(fileName, System.IO.FileMode.Create);
				// The stream overload catches and logs its own exceptions and reports failure as
				// false, so both the false path and the catch path below must clean up.
				bool ret = Write(symbol, stream, previewImage);
				// The stream must be closed before File.Delete, because an open FileStream keeps
				// the file locked.
				stream.Close();

				// if we could not save the file correctly, delete the (partially) written file
				if (!ret)
				{
					// FileMode.Create truncates an existing file, so after a failed save the old
					// content is already gone and the partial file is removed rather than kept.
					if (File.Exists(fileName))
					{
						File.Delete(fileName);
					}
				}
				return ret;
			}
			catch (Exception e)
			{
				// Any exception is logged and turned into false; callers never see the exception
				// itself.
				Logging.Log(this, Torvolio.CyCore.OptionLabels.SaveError, e.ToString(), LoggingType.Error);
				if (stream != null)
				{
					stream.Close();
				}
				if (File.Exists(fileName))
				{
					File.Delete(fileName);
				}
				return false;
			}
		}

		/// <summary>
		/// Saves a symbol to a stream.
		/// </summary>
		/// <param name="symbol">symbol to save.</param>
		/// <param name="outStream">output stream.</param>
		/// <param name="previewImage">image to save as a preview.</param>
		/// <returns><c>true</c> if saved successful, otherwise <c>false</c>.</returns>
		public virtual bool Write(PersistentSymbol symbol, Stream outStream, Image previewImage)
		{
			// Every failure, including the explicit throws below, is caught at the end of this
			// block, logged and reported as false.
			try
			{
				// create new file with header
				using (TorvolioFile file = new TorvolioFile())
				{
					// create the header chunk
					file.Header.Signature = Signature;
					file.Header.VersionHigh = VersionHigh;
					file.Header.VersionLow = VersionLow;

					// The shared formatter's context is updated so that serialized objects can
					// query the writer and the file version while they are being written.
					SerializationContext context = Util.DefaultFormatter.Context.Context as
						SerializationContext;
					if (context != null)
					{
						// Clearing the loader marks this as a write operation and not a load.
						context.CurrentLoader = null;
						context.CurrentWriter = this;
						context.FileVersionHigh = file.Header.VersionHigh;
						context.FileVersionLow = file.Header.VersionLow;
					}

					// create symbol chunk
					FileChunk chunk = CreateSymbolChunk(symbol);
					// CreateSymbolChunk returns null after logging its own error; throwing here
					// sends control to the common failure path.
					if (chunk == null)
					{
						throw new BaseNullReferenceException("chunk");
					}
					file.Chunks.Add(chunk);

					// create image chunk of the original image, if any is given
					if (previewImage != null)
					{
						// Only Bitmap previews are supported; any other Image type aborts the
						// whole save instead of being skipped.
						Bitmap img = previewImage as Bitmap;
						if (img == null)
						{
							throw new BaseNullReferenceException("img");
						}
						// A null preview chunk is skipped silently, so the symbol is still written
						// without a preview.
						chunk = TorvolioFile.CreatePreviewChunk(img, "");
						if (chunk != null)
						{
							file.Chunks.Add(chunk);
						}
					}

					// writing file
					file.Write(outStream);
				}
				// True is returned only after file.Write has finished without throwing.
				return true;
			}
			catch (Exception e)
			{
				Logging.Log(this, Torvolio.CyCore.OptionLabels.SaveError, e.ToString(), LoggingType.Error);
				return false;
			}
		}
		/// <summary>
		/// Saves a symbol to a stream.
		/// </summary>
		/// <param name="symbol">symbol to save.</param>
		/// <param name="outStream">output stream.</param>
		/// <returns><c>true</c> if saved successful, otherwise <c>false</c>.</returns>
		public virtual bool Write(PersistentSymbol symbol, Stream outStream)
		{
			// Saves without a preview image.
			return Write(symbol, outStream, null);
		}

		/// <summary>
		/// Creates a drawing element chunk.
		/// </summary>
		/// <param name="symbol">symbol to save.</param>
		/// <returns>drawing element chunk, <c>null</c> on error.</returns>
		public static FileChunk CreateSymbolChunk(PersistentSymbol symbol)
		{
			// check symbol
			if (symbol == null)
			{
				// Throws for null instead of returning null, so null from this method always means
				// serialization failed.
				throw new BaseArgumentNullException("symbol");
			}

			FileChunk chunk = null;
			try
			{
				// create symbol chunk
				chunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_SYMBOL);
				BinaryWriter writer = chunk.OpenWrite();

				// write symbol object to a memory stream
				MemoryStream iStream = new MemoryStream();
				Util.DefaultFormatter.Serialize(iStream, symbol);

				// save memory stream into chunk
				writer.Write(4207868622u);
				// Length prefix: the serialized symbol bytes follow, e.g. 1200 serialized bytes
				// give 4 + 4 + 1200 bytes of payload.
				writer.Write((int)iStream.Length);
				// GetBuffer can be longer than the data written, so only the first Length bytes
				// are copied.
				writer.Write(iStream.GetBuffer(), 0, (int)iStream.Length);

				iStream.Close();
				chunk.Close();
				return chunk;
			}
			catch (Exception e)
			{
				// The static method has no writer instance, so it logs with a null source.
				Logging.Log(null, Torvolio.CyCore.OptionLabels.SaveSymbolGeneralErrMsg, 
					e.ToString(), LoggingType.Error);
				if (chunk != null)
				{
					chunk.Close();
					chunk.Dispose();
				}
				return null;
			}
		}

		#endregion ---- Public methods ------------------------------------------------
	}
}
