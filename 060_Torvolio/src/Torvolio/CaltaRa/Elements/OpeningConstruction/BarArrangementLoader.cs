using System;
using System.IO;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
	/// <summary>
	/// Loader for custom bar arrangements
	/// </summary>
	public class BarArrangementLoader : IBarArrangementLoader, ILoader, ITorvolioLoader, ILoaderPreviewProvider
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="BarArrangementLoader"/> class
		/// </summary>
		public BarArrangementLoader()
		{
			supportedFileTypes = new FileTypeDescriptionList(1);
			supportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("BarArrangement"), ".bars"));
		}

		#region IBarArrangementLoader methods
		///<summary>
		///Name of the Plugin instance
		///</summary>
		public virtual string Name
		{
			get
			{
				return "Torvolio BarArrangement Loader";
			}
		}

		/// <summary>
		/// The file types this loader supports
		/// </summary>
		/// <remarks>Note: This must not contain <i>null</i> references</remarks>
		public virtual FileTypeDescriptionList SupportedFileTypes
		{
			get
			{
				return supportedFileTypes;
			}
		}
		#endregion
		
		#region ITorvolioLoader methods
		/// <summary>
		/// Gets the file signature loader can handle.
		/// </summary>
		public FourCC Signature
		{
			get
			{
				return BarArrangementWriter.CYG_CHUNK_ID_BARARRANGEMENT_FILEHEAD;
			}
		}

		/// <summary>
		/// Gets the file version loader can handle
		/// </summary>
		public int VersionHigh
		{
			get 
			{
				return 0;
			}
		}

		/// <summary>
		/// Gets the file version loader can handle.
		/// </summary>
		public int VersionLow
		{
			get 
			{
				return 1;
			}
		}
		#endregion

		#region ILoaderPreviewProvider methods
		///<summary>
		///Create a new <see cref="PreviewInfo" /> instance with file specific values.
		///</summary>
		///<param name="file">The file</param>
		///<returns>The <see cref="PreviewInfo" /> instance</returns>
		///<remarks>
		///Note: This must create at least valid default values.<br/>
		///Note: This must not return <i>null</i></remarks>
		public PreviewInfo CreatePreviewInfo(string file)
		{
			return TorvolioFile.CreatePreviewInfo(file, IOManager.IORegistry[AECManager.CustomBarArrangementFileTypeID]);
		}
		#endregion

		#region Loading methods
		/// <summary>
		/// Loads the custom construction
		/// </summary>
		/// <param name="fileName">Name of the file.</param>
		/// <returns>The bar arrangement instance if successful, <i>null</i> otherwise</returns>
		public virtual BarArrangement Load(string fileName)
		{
			Stream strm = null;
			BarArrangement barArrangement = null;

			// Backup the current serialization context and restore it when done
			SerializationContextBackup backup = SerializationContext.BackupContext();
			try
			{
				if (!File.Exists(fileName))
					return null;

				// Open stream and set binary format
				strm = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);

				// Construct file manager and read header
				using (TorvolioFile file = new TorvolioFile())
				{
					if (!file.Read(strm))
						throw new BaseException("Reading the bar arrangement file stream failed.");

					SerializationContext context = Util.DefaultFormatter.Context.Context as SerializationContext;

					// Initialize the context
					if (context != null)
					{
						context.CurrentLoader = this;
						context.CurrentWriter = null;
						context.FileVersionHigh = file.Header.VersionHigh;
						context.FileVersionLow = file.Header.VersionLow;
					}

					foreach (FileChunk chunk in file.Chunks)
					{
						// Read bar arrangement chunk
						if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_BAR_ARRANGEMENT)
						{
							barArrangement = ReadBarArrangementChunk(chunk);
							if (barArrangement == null)
								throw new BaseNullReferenceException("Reading a bar arrangement chunk failed.");
						}
					}
				}

				// Close the stream
				strm.Close();
				return barArrangement;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				if (strm != null)
					strm.Close();
				return null;
			}
			finally
			{
				if (backup != null)
					backup.Restore();
			}
		}

		/// <summary>
		/// Reads a bar arrangement chunk
		/// </summary>
		/// <param name="chunk">The chunk.</param>
		/// <returns>The bar arrangement instance if successful, <i>null</i> otherwise</returns>
		private BarArrangement ReadBarArrangementChunk(FileChunk chunk)
		{
			try
			{
				System.IO.BinaryReader reader = chunk.OpenRead();

				// Load the serialized data into a byte array
				Int32 buflen = reader.ReadInt32();
				MemoryStream ms = new MemoryStream(reader.ReadBytes(buflen));

				// Deserialize from byte array and return the instance
				BarArrangement result = (BarArrangement)Util.DefaultFormatter.Deserialize(ms);
				ms.Close();

				chunk.Close();
				return result;
			}
			catch (SerializationException ex)
			{
				Logging.Log(this, "ReadBarArrangementChunk", ex.ToString(), LoggingType.Error);
				return null;
			}
			catch (Exception ex)
			{
				Logging.Log(this, "ReadBarArrangementChunk", ex.ToString(), LoggingType.Error);
				return null;
			}
			finally
			{
				// Close chunk stream
				chunk.Close();
			}
		}
		#endregion

		#region Fields
		private readonly FileTypeDescriptionList supportedFileTypes;
		#endregion
	}
}
