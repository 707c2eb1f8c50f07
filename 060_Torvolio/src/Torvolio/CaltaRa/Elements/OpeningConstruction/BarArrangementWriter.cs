using System;
using System.Drawing;
using System.IO;
using System.Text;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Serialization;
using Torvolio.PrilaZo.IO;

using Torvolio.CyCore.V2D;


namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
	/// <summary>
	/// Bar arrangement file writer
	/// </summary>
	public class BarArrangementWriter : Writer, IBarArrangementWriter, ITorvolioWriter, IWriter
	{
		#region Constructor
		/// <summary>
		/// Initializes a new instance of the <see cref="BarArrangementWriter"/> class
		/// </summary>
		public BarArrangementWriter() : base(1)
		{
			base.SupportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strBarArrangementFileDescription"), ".bars"));
			base.WriterOptions.AddDefaultPreviewProperties(true, PreviewWidth, PreviewHeight);
			base.WriterOptions.AddPreviewNameProperty("");
		}
		#endregion
		
		#region ITorvolioWriter methods
		/// <summary>
		/// Gets the name of the writer
		/// </summary>
		public override string Name
		{
			get
			{
				return "BriveLin BarArrangement Writer";
			}
		}

		/// <summary>
		/// Gets the file signature.
		/// </summary>
		public FourCC Signature
		{
			get
			{
				return BarArrangementWriter.CYG_CHUNK_ID_BARARRANGEMENT_FILEHEAD;
			}
		}

		/// <summary>
		/// Gets the file version the writer produces
		/// </summary>
		public int VersionHigh
		{
			get 
			{
				return 0;
			}
		}

		/// <summary>
		/// Gets the file version the writer produces.
		/// </summary>
		public int VersionLow
		{
			get 
			{
				return 1;
			}
		}
		#endregion

		#region IWriter methods
		/// <summary>
		/// Writes the specified bar arrangement
		/// </summary>
		/// <param name="barArrangement">The<see cref="BarArrangement"/>instance to write</param>
		/// <param name="fileName">Name of the file.</param>
		/// <returns><i>true</i> if successful, <i>false</i> otherwise</returns>
		public virtual bool Write(BarArrangement barArrangement, string fileName)
		{
			if (barArrangement == null)
				throw new BaseArgumentNullException("barArrangement");
			if (string.IsNullOrEmpty(fileName))
				return false;

			// Ensure correct file extension
			string file = ValidateFileExtension(fileName);

			FileChunk chunk_preview = null;
			View2DControl barEditor = Controls.OpeningConstruction.BarEditorDialog.editView;

			// Create preview chunk object
			if (((bool)this.WriterOptions["WithPreview"]) && barEditor != null)
			{
				try
				{
					Bitmap preview = barEditor.GetImage((int)WriterOptions["PreviewWidth"],
						(int)WriterOptions["PreviewHeight"]) as Bitmap;

					if (preview != null)
					{
						chunk_preview = TorvolioFile.CreatePreviewChunk(preview, (string)WriterOptions["Name"], file);
						preview.Dispose();
					}
				}
				catch (System.Exception ex)
				{
					Logging.Log(this, "Write", ex, LoggingType.Error);
				}
			}

			// Backup the current serialization context and restore it when done
			SerializationContextBackup backup = SerializationContext.BackupContext();
			System.IO.Stream strm = null;
			try
			{
				// Open writer
				strm = new FileStream(file, System.IO.FileMode.Create);

				// Construct file manager and write data
				using (TorvolioFile torvolioFile = new TorvolioFile())
				{
					// Set the file header
					torvolioFile.Header.Signature = BarArrangementWriter.CYG_CHUNK_ID_BARARRANGEMENT_FILEHEAD;
					torvolioFile.Header.VersionHigh = 0;
					torvolioFile.Header.VersionLow = 1;

					SerializationContext context = Util.DefaultFormatter.Context.Context as SerializationContext;

					// Initialize the context
					if (context != null)
					{
						context.CurrentLoader = null;
						context.CurrentWriter = this;
						context.FileVersionHigh = torvolioFile.Header.VersionHigh;
						context.FileVersionLow = torvolioFile.Header.VersionLow;
					}

					// First, write the bar arrangement chunk
					FileChunk barArrangementChunk = CreateBarArrangementChunk(barArrangement);
					if (barArrangementChunk == null)
						return false;
					torvolioFile.Chunks.Add(barArrangementChunk);

					// Write the preview only if available
					if (chunk_preview != null)
						torvolioFile.Chunks.Add(chunk_preview);

					torvolioFile.Write(strm);
				}

				// Close the file
				strm.Close();
				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return false;
			}
			finally
			{
				if (strm != null)
					strm.Close();
				if (backup != null)
					backup.Restore();
			}
		}

		/// <summary>
		/// Creates a bar arrangement chunk
		/// </summary>
		private FileChunk CreateBarArrangementChunk(BarArrangement bars)
		{
			FileChunk chunk = null;
			try
			{
				chunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_BAR_ARRANGEMENT);

				System.IO.BinaryWriter writer = chunk.OpenWrite();

				// Serialize the instance to a memory stream
				System.IO.MemoryStream ms = new System.IO.MemoryStream();

				// Serialize data to the stream
				Util.DefaultFormatter.Serialize(ms, bars);

				// Save the length
				writer.Write((Int32)ms.Length);

				// Save the buffer
				writer.Write(ms.GetBuffer(), 0, (Int32)ms.Length);

				ms.Close();

				chunk.Close();
				return chunk;
			}
			catch (Exception ex)
			{
				Logging.Log(this,"CreateBarArrangementChunk",ex.ToString(),LoggingType.Error);
				if (chunk != null)
				{
					chunk.Close();
					chunk.Dispose();
				}
				return null;
			}
		}
		#endregion	
			
		#region Public
		/// <summary>
		/// Writer signature
		/// </summary>
		public static FourCC CYG_CHUNK_ID_BARARRANGEMENT_FILEHEAD = new FourCC("BARS");
		#endregion


		#region Internal stuff
		private const int PreviewWidth = 64;
		private const int PreviewHeight = 64;
		#endregion
	}
}
