using System;
using System.IO;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// Writer of document files, the counterpart of <see cref="DocumentLoader"/>: a file with the
	/// document header, one chunk with the document and one chunk per foil of the document.
	/// </summary>
	public class DocumentWriter : Writer, IDocumentWriter, IBrivelinWriter
	{
		private readonly ExceptionStack bugStack = new ExceptionStack();

		public DocumentWriter()
			: base(1)
		{
			int idx = SupportedFileTypes.Add(new FileTypeDescription(
				ResourceHelper.GetString("Core.IO.DocFileType"), TorvolioFile.FileHeaderProduct));
			// how files the objects refer to (meshes, textures) are kept: embedded in the document
			this.WriterOptions["FileEmbedding"] = FileEmbeddingType.Embed;
		}

		public override string Name
		{
			get { return "DocumentWriter"; }
		}

		/// <summary>
		/// The signature of the file header; the one <see cref="DocumentLoader"/> reads.
		/// </summary>
		public FourCC Signature
		{
			get { return TorvolioChunkIDs.CYG_CHUNK_ID_CYP_FILEHEAD; }
		}

		public int VersionHigh
		{
			get { return 0; }
		}

		public int VersionLow
		{
			get { return 6; }
		}

		/// <summary>
		/// The errors of the last write.
		/// </summary>
		public ExceptionStack BugStack
		{
			get { return this.bugStack; }
		}

		/// <summary>
		/// Writes the document to the file. A file that could not be written completely is
		/// deleted. With <paramref name="setDocumentName"/> the document takes the file as its
		/// file and counts as saved.
		/// </summary>
		public virtual bool Write(Document document, string fileName, bool setDocumentName)
		{
			if (document == null)
			{
				throw new BaseArgumentNullException("document");
			}
			if (string.IsNullOrEmpty(fileName))
			{
				return false;
			}

			fileName = ValidateFileExtension(fileName);
			Stream stream = null;
			try
			{
				stream = new FileStream(fileName, FileMode.Create);
				bool ret = Write(document, stream);
				stream.Close();
				stream = null;

				if (!ret)
				{
					if (File.Exists(fileName))
					{
						File.Delete(fileName);
					}
					return false;
				}

				if (setDocumentName)
				{
					document.DocumentFileName = fileName;
					document.SetDirtyFlag(false);
				}
				return true;
			}
			catch (Exception e)
			{
				Logging.Log(this, "Write: ", e, LoggingType.Error);
				ProcessException(e);
				this.bugStack.ProcessAborted = true;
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
		/// Writes the document to the stream.
		/// </summary>
		public virtual bool Write(Document document, Stream outStream)
		{
			this.bugStack.Reset();
			try
			{
				using (TorvolioFile file = new TorvolioFile())
				{
					file.Header.Signature = Signature;
					file.Header.VersionHigh = VersionHigh;
					file.Header.VersionLow = VersionLow;

					// objects being written can ask for the writer and the file version
					SerializationContext context = Util.DefaultFormatter.Context.Context as SerializationContext;
					if (context != null)
					{
						context.CurrentLoader = null;
						context.CurrentWriter = this;
						context.FileVersionHigh = file.Header.VersionHigh;
						context.FileVersionLow = file.Header.VersionLow;
					}

					file.Chunks.Add(CreateChunk(TorvolioChunkIDs.CYG_CHUNK_ID_DOC, document));

					// the foils with the objects they hold
					foreach (BaseObject baseObject in document.DocumentGroup.BaseObjectList)
					{
						BFoil foil = baseObject as BFoil;
						if (foil != null)
						{
							file.Chunks.Add(CreateChunk(TorvolioChunkIDs.CYG_CHUNK_ID_BFOIL, foil));
						}
					}

					file.Write(outStream);
				}
				return true;
			}
			catch (Exception e)
			{
				Logging.Log(this, "Write: ", e, LoggingType.Error);
				ProcessException(e);
				this.bugStack.ProcessAborted = true;
				return false;
			}
			finally
			{
				SerializationContext context = Util.DefaultFormatter.Context.Context as SerializationContext;
				if (context != null && context.CurrentWriter == this)
				{
					context.CurrentWriter = null;
				}
			}
		}

		/// <summary>
		/// A chunk holding the serialized object, preceded by its length (as
		/// <see cref="DocumentLoader"/> reads it).
		/// </summary>
		private static FileChunk CreateChunk(FourCC chunkID, object graph)
		{
			FileChunk chunk = new FileChunk(chunkID);
			try
			{
				BinaryWriter writer = chunk.OpenWrite();
				using (MemoryStream stream = new MemoryStream())
				{
					Util.DefaultFormatter.Serialize(stream, graph);
					writer.Write((int)stream.Length);
					writer.Write(stream.GetBuffer(), 0, (int)stream.Length);
				}
				return chunk;
			}
			finally
			{
				chunk.Close();
			}
		}

		private void ProcessException(Exception e)
		{
			if (this.bugStack.Exceptions != null && e != null)
			{
				this.bugStack.Exceptions.Push(e.InnerException ?? e);
			}
		}
	}
}
